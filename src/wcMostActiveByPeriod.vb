' Shows four side-by-side rankings of the most active symbols, one per period of minutes, all
' drawn into one picture box by eight clsGridList objects. Each period has a head grid holding its
' period box and countdown label, with a data grid below it. Raw message text enters through
' DataIn; each LE message updates all four symbol lists, which are then sorted, written into the
' data grids and repainted after a delay. A one-second timer counts each period down; at zero it
' empties that period's list and grid and starts the count again, so each column holds only
' activity since its last reset. The host sets properties and then calls LoadControl: until then
' setters only store values, and FlagDo blocks DataIn while data or layout is rebuilt.
Imports System.Runtime.InteropServices
Imports clsGridList
Imports System.Timers
Imports System.Threading
Imports System.Math
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports TorneRel.Libraries.BroadcastMsg

''' <summary>
''' Per-period state sits in parallel slots 0 to 3: oGrids(k), oHeads(k), oListofSymbols(k),
''' tbSetTime(k+1), lbMin(k+1) and strTime(k+1) all describe the same period. Many methods loop with
''' a fixed bound of 0 to 3, so the count of four is built into the layout, the painting and the
''' countdown.
''' </summary>
Public Class wcMostActiveByPeriod
    ''' <summary>
    ''' Window Graphics made by GetDC and handed to every grid. It is used to measure text and to
    ''' draw single cells outside Paint, and GetDC replaces it whenever a single cell is redrawn or
    ''' the box is resized.
    ''' </summary>
    Private gDC As Graphics = Nothing
    ''' <summary>
    ''' Gate checked by DataIn: while it is False every incoming message is dropped. It starts True.
    ''' </summary>
    Private bStopAuth As Boolean = True
    ''' <summary>
    ''' Parsed form of the message DataIn is handling. SortData reads every field from it, so it
    ''' must be set before SortData runs; DataIn sets it back to Nothing when done.
    ''' </summary>
    Private oMsg As Message = Nothing
    ''' <summary>
    ''' Set by LoadControl. Property setters and event handlers skip their drawing and clearing work
    ''' until it is True, so values given before loading are only stored and are picked up by the
    ''' setup steps.
    ''' </summary>
    Private bLoaded As Boolean = False
    ''' <summary>
    ''' One symbol list per period, indices 0 to 3, created in the constructor. DataIn and
    ''' ClearDataAtCol both lock this array object, so a clear from the timer thread never runs in
    ''' the middle of an update.
    ''' </summary>
    Private oListofSymbols(3) As clsListOfSymbols
    ''' <summary>
    ''' Holds oGrids, the data grids, and oHeads, the head grids, each kept in period order so index
    ''' k of one matches index k of the other.
    ''' </summary>
    Public oListsOfGridList As clsGridListsCollection = New clsGridListsCollection
    ''' <summary>
    ''' Declared WithEvents so the MouseOver and MouseLeave handlers below run for them. The
    ''' constructor adds them to oGrids in this order, so oGridList1 is oGrids(0) and oGridList4 is
    ''' oGrids(3); the handlers rely on that pairing.
    ''' </summary>
    Private WithEvents oGridList1 As clsGridList.clsGridList = Nothing
    Private WithEvents oGridList2 As clsGridList.clsGridList = Nothing
    Private WithEvents oGridList3 As clsGridList.clsGridList = Nothing
    Private WithEvents oGridList4 As clsGridList.clsGridList = Nothing
    ''' <summary>
    ''' Delay timer for repaints after data changes. RefreshPictureBox starts it, and its Elapsed
    ''' handler stops it and repaints once on the UI thread.
    ''' </summary>
    Private WithEvents tmRefreshPictureBox As System.Timers.Timer = Nothing
    Public Event Drag(ByVal strSymbol As String, ByVal Color As System.Drawing.Color)
    Public Event Actived()
    Public Event MouseOverColumn(ByVal strColumn As String)
    Public Event MouseLeaveColumn(ByVal bToolTipActive As Boolean)
    Public Event SendErrorMsg(ByVal SubName As String, ByVal ErrorMsg As String)
    ''' <summary>
    ''' Raised after loading whenever a period, the ranking type or ResetProcess changes them, with
    ''' the type name and all four periods.
    ''' </summary>
    Public Event ItemChange(ByVal MostActiveByPeriod As String, ByVal Period1 As Single, ByVal Period2 As Single, ByVal Period3 As Single, ByVal Period4 As Single)
    ''' <summary>
    ''' Raised for a double-click on a filled change cell, or on a filled price cell while column 2
    ''' shows Last. Row and Col are grid indices, with data starting at row 2.
    ''' </summary>
    Public Event DoubleClickColumn(ByVal Symbol As String, ByVal Row As Byte, ByVal Col As Byte)
    ''' <summary>
    ''' Widths of columns 1 to 3 in percent of the picture box width, one array per ranking type;
    ''' index 0 is never read. Each set sums to 24.86, so the four grids together take about 99.4
    ''' percent of the width before the 2-pixel gaps.
    ''' </summary>
    Private arrColTrade As Double() = New Double() {0, 11.8, 8.06, 5}
    Private arrColValue As Double() = New Double() {0, 9.8, 10.06, 5}
    Private arrColVolume As Double() = New Double() {0, 9.8, 10.06, 5}
    ''' <summary>
    ''' Names for header columns 1 to 3. Index 2 is always Last, and index 4 is the measure name
    ''' column 2 shows when it is swapped away from the price.
    ''' </summary>
    Private arrColNameTrade As String() = New String() {"", "Symbol", "Last", "Chg", "Deals"}
    Private arrColNameVolume As String() = New String() {"", "Symbol", "Last", "Chg", "Volume"}
    Private arrColNameValue As String() = New String() {"", "Symbol", "Last", "Chg", "Value(K฿)"}
    ''' <summary>
    ''' Least widths in pixels for columns 1 to 3, measured by SetMinWidthColumn from the sample
    ''' strings in arrTextCol and used as floors by ReSizePictureBox.
    ''' </summary>
    Private arrMinWidthCol(3) As Double
    ''' <summary>
    ''' Sample texts sized like the widest expected value of each column; only their measured width
    ''' is used, never their content.
    ''' </summary>
    Private arrTextCol As String() = New String(3) {}
#Region "Property"
    ''' <summary>
    ''' While this is False, DataIn drops every message. The countdown keeps running either way.
    ''' </summary>
    Public Property StopAuth() As Boolean
        Get
            Return bStopAuth
        End Get
        Set(ByVal Val As Boolean)
            bStopAuth = Val
        End Set
    End Property

    ''' <summary>
    ''' Exposes the inner picture box on which all eight grids draw.
    ''' </summary>
    Public ReadOnly Property PictureBox() As PictureBox
        Get
            Return PictureBox1
        End Get
    End Property

    ''' <summary>
    ''' Color fields read by the setup and recoloring methods. They can be set before LoadControl,
    ''' which then builds the grids with them.
    ''' </summary>
    Private m_BgColor As Color
    Private m_UpColor As Color
    Private m_NoChgColor As Color
    Private m_DownColor As Color
    Private m_GridColor As Color
    Private m_ValueColor As Color
    Private m_VolumeColor As Color
    Private m_FontName As String = "Arial"
    Private m_FontSize As Integer = 10
    Private m_URL As String
    Private m_KeyAuth As String = "YOUR_KEY_AUTH"
    Private m_CeilingColor As Color
    Private m_FloorColor As Color
    Private m_Row As Integer
    ''' <summary>
    ''' Period lengths in minutes for grids 0 to 3, defaulting to 1, 2, 3 and 4. SetTime turns each
    ''' into the start value of its countdown.
    ''' </summary>
    Private m_PeriodValue1 As Double = 1, m_PeriodValue2 As Double = 2, m_PeriodValue3 As Double = 3, m_PeriodValue4 As Double = 4
    ''' <summary>
    ''' Chooses what the lists accumulate and rank by: deal count, value or volume.
    ''' </summary>
    Private m_MostActiveType As MostActType = MostActType.Value
    ''' <summary>
    ''' When False, volumes are shown multiplied by the board lot; when True, they are shown as
    ''' received.
    ''' </summary>
    Private m_DisplayVolume As Boolean
    Private m_HeaderBgColor As Color
    Private m_SubHeaderBgColor As Color
    Private m_FontHeaderColor As Color
    ''' <summary>
    ''' Count of periods. The constructor creates this many head grids and symbol lists.
    ''' </summary>
    Private m_Col As Integer = 4
    ''' <summary>
    ''' When False, hovering the column 2 header sets no tooltip text.
    ''' </summary>
    Private m_ToolTip As Boolean = True
    ''' <summary>
    ''' Background that highlights the column 2 header while the mouse is over it.
    ''' </summary>
    Private m_BgLinkColor As Color = Color.Coral
    ''' <summary>
    ''' Background of a column 2 header that shows the measure instead of Last.
    ''' </summary>
    Private m_SortHeaderBgColor As Color

    Public Property SortHeaderBgColor() As Color
        Get
            Return m_SortHeaderBgColor
        End Get
        Set(ByVal Value As Color)
            ' Only headers currently showing the measure take this color; headers reading Last
            ' keep the normal header background.
            If m_SortHeaderBgColor <> Value Then
                m_SortHeaderBgColor = Value
                If bLoaded Then
                    SetSortHeaderBgColor()
                End If
            End If
        End Set
    End Property

    Public Property ValueColor() As Color
        Get
            Return m_ValueColor
        End Get
        Set(ByVal Value As Color)
            ' This color is used for column 2 in both the Trade and Value types, so every visible
            ' row is recolored.
            If m_ValueColor <> Value Then
                m_ValueColor = Value
                If bLoaded Then
                    SetFontColor()
                End If
            End If
        End Set
    End Property

    Public Property VolumeColor() As Color
        Get
            Return m_VolumeColor
        End Get
        Set(ByVal Val As Color)
            ' Used for column 2 only when the type is Volume and the column shows the measure.
            If m_VolumeColor <> Val Then
                m_VolumeColor = Val
                If bLoaded Then
                    SetFontColor()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read on the next hover of a column 2 header, so no redraw is needed here.
    ''' </summary>
    Public Property ToolTip() As Boolean
        Get
            Return m_ToolTip
        End Get
        Set(ByVal Val As Boolean)
            m_ToolTip = Val
        End Set
    End Property

    Public Property FontHeaderColor() As Color
        Get
            Return Me.m_FontHeaderColor
        End Get
        Set(ByVal Val As Color)
            ' Applied to row 1 of every data grid, with each changed cell redrawn at once.
            If Me.m_FontHeaderColor <> Val Then
                Me.m_FontHeaderColor = Val
                If Me.bLoaded Then
                    Call SetFontHeaderColor()
                End If
            End If
        End Set
    End Property

    Public Property HeaderBgColor() As Color
        Get
            Return Me.m_HeaderBgColor
        End Get
        Set(ByVal Val As Color)
            ' Column 2 headers showing the measure keep the sort color; SetHeaderBgColor skips
            ' them.
            If Me.m_HeaderBgColor <> Val Then
                Me.m_HeaderBgColor = Val
                If Me.bLoaded Then
                    Call SetHeaderBgColor()
                End If
            End If
        End Set
    End Property

    Public Property SubHeaderBgColor() As Color
        Get
            Return Me.m_SubHeaderBgColor
        End Get
        Set(ByVal Val As Color)
            ' SetSubHeaderBgColor only stores the cell colors, so the whole box is repainted to
            ' show them.
            If Me.m_SubHeaderBgColor <> Val Then
                Me.m_SubHeaderBgColor = Val
                If Me.bLoaded Then
                    Call SetSubHeaderBgColor()
                    Me.PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property DisplayVolume() As Boolean
        Get
            Return Me.m_DisplayVolume
        End Get
        Set(ByVal Val As Boolean)
            ' Refills every grid so volume cells switch between the lot-multiplied and raw forms.
            ' FlagDo is cleared around each refill, so DataIn drops messages that arrive
            ' meanwhile.
            If Me.m_DisplayVolume <> Val Then
                Me.m_DisplayVolume = Val
                If Me.bLoaded Then
                    Dim i As Integer

                    For i = 0 To Me.oListsOfGridList.oGrids.Count - 1
                        Me.FlagDo = False
                        Call Me.AddDataToGrid(CByte(i))
                        Me.FlagDo = True
                    Next
                End If
            End If
        End Set
    End Property

    Public Property Rows() As Byte
        Get
            Return CByte(Me.m_Row)
        End Get
        Set(ByVal Val As Byte)
            ' Number of data rows per grid. DrawRow reads it only during LoadControl, so a change
            ' after loading alters how many rows the clearing loops blank, not how many rows the
            ' grids have.
            If Me.m_Row <> Val Then
                Me.m_Row = Val
            End If
        End Set
    End Property

    Public Property PeriodValue1() As Double
        Get
            Return Me.m_PeriodValue1
        End Get
        Set(ByVal Val As Double)
            Dim strType As String = ""

            ' A change after loading reports all four periods through ItemChange, then empties
            ' grid 0 and its list and restarts its countdown from the new length, so no data from
            ' the old period stays. When the same value comes back through ChkValueChange's ByRef
            ' copy-back, this test makes the call do nothing.
            If Me.m_PeriodValue1 <> Val Then
                Me.m_PeriodValue1 = Val

                If Me.bLoaded Then
                    ' Maps the ranking type to the name ItemChange carries.
                    Select Case Me.m_MostActiveType
                        Case MostActType.Trade
                            strType = "MostActiveTrade"
                        Case MostActType.Value
                            strType = "MostActiveValue"
                        Case MostActType.Volume
                            strType = "MostActiveVolume"
                    End Select

                    RaiseEvent ItemChange(strType, Me.m_PeriodValue1, Me.m_PeriodValue2, Me.m_PeriodValue3, Me.m_PeriodValue4)
                End If

                If Me.bLoaded Then
                    ' Clearing before SetTime1 means the new countdown starts on an empty column.
                    ' SetTime1 with its default argument also updates label 1 through Invoke.
                    Call Me.ClearDataAtCol(0)
                    Call Me.SetTime1()
                    Me.PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property PeriodValue2() As Double
        Get
            Return Me.m_PeriodValue2
        End Get
        Set(ByVal Val As Double)
            Dim strType As String = ""

            ' Same steps as PeriodValue1, for grid 1, label 2 and the second countdown.
            If Me.m_PeriodValue2 <> Val Then
                Me.m_PeriodValue2 = Val

                If Me.bLoaded Then
                    Select Case Me.m_MostActiveType
                        Case MostActType.Trade
                            strType = "MostActiveTrade"
                        Case MostActType.Value
                            strType = "MostActiveValue"
                        Case MostActType.Volume
                            strType = "MostActiveVolume"
                    End Select

                    RaiseEvent ItemChange(strType, Me.m_PeriodValue1, Me.m_PeriodValue2, Me.m_PeriodValue3, Me.m_PeriodValue4)
                End If

                If Me.bLoaded Then
                    Call Me.ClearDataAtCol(1)
                    Call Me.SetTime2()
                    Me.PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property PeriodValue3() As Double
        Get
            Return Me.m_PeriodValue3
        End Get
        Set(ByVal Val As Double)
            Dim strType As String = ""

            ' Same steps as PeriodValue1, for grid 2, label 3 and the third countdown.
            If Me.m_PeriodValue3 <> Val Then
                Me.m_PeriodValue3 = Val

                If Me.bLoaded Then
                    Select Case Me.m_MostActiveType
                        Case MostActType.Trade
                            strType = "MostActiveTrade"
                        Case MostActType.Value
                            strType = "MostActiveValue"
                        Case MostActType.Volume
                            strType = "MostActiveVolume"
                    End Select

                    RaiseEvent ItemChange(strType, Me.m_PeriodValue1, Me.m_PeriodValue2, Me.m_PeriodValue3, Me.m_PeriodValue4)
                End If

                If Me.bLoaded Then
                    Call Me.ClearDataAtCol(2)
                    Call Me.SetTime3()
                    Me.PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property PeriodValue4() As Double
        Get
            Return Me.m_PeriodValue4
        End Get
        Set(ByVal Val As Double)
            Dim strType As String = ""

            ' Same steps as PeriodValue1, for grid 3, label 4 and the fourth countdown.
            If Me.m_PeriodValue4 <> Val Then
                Me.m_PeriodValue4 = Val

                If Me.bLoaded Then
                    Select Case Me.m_MostActiveType
                        Case MostActType.Trade
                            strType = "MostActiveTrade"
                        Case MostActType.Value
                            strType = "MostActiveValue"
                        Case MostActType.Volume
                            strType = "MostActiveVolume"
                    End Select

                    RaiseEvent ItemChange(strType, Me.m_PeriodValue1, Me.m_PeriodValue2, Me.m_PeriodValue3, Me.m_PeriodValue4)
                End If

                If Me.bLoaded Then
                    Call Me.ClearDataAtCol(3)
                    Call Me.SetTime4()
                    Me.PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property MostActiveType() As MostActType
        Get
            Return Me.m_MostActiveType
        End Get
        Set(ByVal Val As MostActType)
            Dim strType As String = ""

            ' The old measure cannot be turned into the new one, so a change after loading
            ' rebuilds the layout and throws away all collected data.
            If Me.m_MostActiveType <> Val Then
                Me.m_MostActiveType = Val

                If Me.bLoaded Then
                    Select Case Me.m_MostActiveType
                        Case MostActType.Trade
                            strType = "MostActiveTrade"
                        Case MostActType.Value
                            strType = "MostActiveValue"
                        Case MostActType.Volume
                            strType = "MostActiveVolume"
                    End Select

                    RaiseEvent ItemChange(strType, Me.PeriodValue1, Me.PeriodValue2, Me.PeriodValue3, Me.PeriodValue4)
                End If

                If Me.bLoaded Then
                    ' The order matters: the sample texts feed the measured least widths, which
                    ' feed the column widths. Then headers are renamed, every list and grid is
                    ' emptied, the box is repainted and all four countdowns restart. FlagDo stays
                    ' False so DataIn drops messages until the rebuild ends.
                    Me.FlagDo = False
                    Call Me.SetArrTextColumn()
                    Call Me.SetMinWidthColumn()
                    Call Me.ReSizePictureBox()
                    Call Me.SetHeaderNew()
                    Call Me.ClearAllData()
                    Me.PictureBox1.Refresh()
                    Call Me.SetTime()
                    Me.FlagDo = True
                End If
            End If
        End Set
    End Property

    Public Property CeilingColor() As Color
        Get
            Return Me.m_CeilingColor
        End Get
        Set(ByVal Val As Color)
            ' Used for a symbol whose last price equals its ceiling; see the color rule in
            ' SetFontColor.
            If Me.m_CeilingColor <> Val Then
                Me.m_CeilingColor = Val
                If Me.bLoaded Then
                    Call Me.SetFontColor()
                End If
            End If
        End Set
    End Property

    Public Property FloorColor() As Color
        Get
            Return Me.m_FloorColor
        End Get
        Set(ByVal Val As Color)
            ' Used for a symbol whose last price equals its floor, tested after the ceiling, so a
            ' symbol whose ceiling and floor are equal gets the ceiling color.
            If Me.m_FloorColor <> Val Then
                Me.m_FloorColor = Val
                If Me.bLoaded Then
                    Call Me.SetFontColor()
                End If
            End If
        End Set
    End Property

    Public Property URL() As String
        Get
            Return Me.m_URL
        End Get
        Set(ByVal Val As String)
            If Me.m_URL <> Val Then
                Me.m_URL = Val
            End If
        End Set
    End Property

    Public Property KeyAuth() As String
        Get
            Return Me.m_KeyAuth
        End Get
        Set(ByVal Val As String)
            If Me.m_KeyAuth <> Val Then
                Me.m_KeyAuth = Val
            End If
        End Set
    End Property

    Public Property FontName() As String
        Get
            Return Me.m_FontName
        End Get
        Set(ByVal Val As String)
            ' Text width changes with the face, so the period boxes are resized and the columns,
            ' grids and boxes are laid out again before the repaint.
            If Me.m_FontName <> Val Then
                Me.m_FontName = Val
                If Me.bLoaded Then
                    Call Me.SetFontName()
                    Call Me.SetSizeControl()
                    Call Me.ReSizePictureBox()
                    Call Me.SetGridPosition()
                    Call Me.SetControlPosition()
                    Me.PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property FontSize() As Integer
        Get
            Return Me.m_FontSize
        End Get
        Set(ByVal Val As Integer)
            ' Same steps as a face change. Head grids keep size 10 whatever the value; see
            ' SetFontSize.
            If Me.m_FontSize <> Val Then
                Me.m_FontSize = Val
                If Me.bLoaded Then
                    Call Me.SetFontSize()
                    Call Me.SetSizeControl()
                    Call Me.ReSizePictureBox()
                    Call Me.SetGridPosition()
                    Call Me.SetControlPosition()
                    Me.PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property GridColor() As Color
        Get
            Return Me.m_GridColor
        End Get
        Set(ByVal Val As Color)
            ' Applied as the border color of all eight grids, with borders switched on.
            If Me.m_GridColor <> Val Then
                Me.m_GridColor = Val
                If Me.bLoaded Then
                    Call Me.SetGridColor()
                    Me.PictureBox1.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property BgColor() As Color
        Get
            Return Me.m_BgColor
        End Get
        Set(ByVal Val As Color)
            ' Also colors the picture box and the control itself, so the gaps between grids match.
            If Me.m_BgColor <> Val Then
                Me.m_BgColor = Val

                If Me.bLoaded Then
                    Call Me.SetBgColor()
                    Me.PictureBox1.Refresh()
                End If

            End If
        End Set
    End Property

    Public Property UpColor() As Color
        Get
            Return Me.m_UpColor
        End Get
        Set(ByVal Val As Color)
            ' Color for a positive change. GetCompareColor picks it, and SetFontColor redraws only
            ' cells whose color actually changes.
            If Me.m_UpColor <> Val Then
                Me.m_UpColor = Val
                If Me.bLoaded Then
                    Call Me.SetFontColor()
                End If
            End If
        End Set
    End Property

    Public Property NoChgColor() As Color
        Get
            Return Me.m_NoChgColor
        End Get
        Set(ByVal Val As Color)
            If Me.m_NoChgColor <> Val Then
                Me.m_NoChgColor = Val
                If Me.bLoaded Then
                    Call Me.SetFontColor()
                End If
            End If
        End Set
    End Property

    Public Property DownColor() As Color
        Get
            Return Me.m_DownColor
        End Get
        Set(ByVal Val As Color)
            If Me.m_DownColor <> Val Then
                Me.m_DownColor = Val
                If Me.bLoaded Then
                    Call Me.SetFontColor()
                End If
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Puts the periods back to 1 to 4 by writing the fields directly, so no setter clears columns
    ''' one by one. The text box writes then fire TextChanged, which finds the values already equal
    ''' and changes nothing.
    ''' </summary>
    Public Sub ResetProcess()
        Me.m_PeriodValue1 = 1
        Me.m_PeriodValue2 = 2
        Me.m_PeriodValue3 = 3
        Me.m_PeriodValue4 = 4

        Me.tbSetTime1.Text = CStr(Me.m_PeriodValue1)
        Me.tbSetTime2.Text = CStr(Me.m_PeriodValue2)
        Me.tbSetTime3.Text = CStr(Me.m_PeriodValue3)
        Me.tbSetTime4.Text = CStr(Me.m_PeriodValue4)

        Dim strType As String = ""

        ' Reported only after loading, like the setters.
        If Me.bLoaded Then
            Select Case Me.m_MostActiveType
                Case MostActType.Trade
                    strType = "MostActiveTrade"
                Case MostActType.Value
                    strType = "MostActiveValue"
                Case MostActType.Volume
                    strType = "MostActiveVolume"
            End Select

            RaiseEvent ItemChange(strType, Me.m_PeriodValue1, Me.m_PeriodValue2, Me.m_PeriodValue3, Me.m_PeriodValue4)
        End If

        ' Every grid's column 2 goes back to Last with the header background, before all data is
        ' emptied, the box repainted and all countdowns restarted.
        For Each i As clsGridList.clsGridList In Me.oListsOfGridList.oGrids
            i.TextMatrix(1, 2) = "Last"
            i.BackColorMatrix(1, 2) = Me.m_HeaderBgColor
        Next

        Call Me.ClearAllData()
        Me.PictureBox1.Refresh()
        Call Me.SetTime()
    End Sub

    ''' <summary>
    ''' Recolors the rows already on screen after a color property changes, using the same rules as
    ''' AddDataToGrid. Each cell goes through RefreshFontColor, so only cells whose color changes
    ''' are redrawn, one by one. FlagDo is False for the duration so DataIn drops messages.
    ''' </summary>
    Private Sub SetFontColor()
        Try
            Me.FlagDo = False

            Dim iRow As Integer = 0
            Dim oTmpSymbol As clsSymbol = Nothing
            Dim oGrid As clsGridList.clsGridList = Nothing
            Dim iNewColor As System.Drawing.Color = New System.Drawing.Color
            Dim oComColor As System.Drawing.Color = New System.Drawing.Color
            Dim i As Integer = 0

            For j As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                oGrid = Me.oListsOfGridList.oGrids(j)
                iRow = 0
                i = 0
                For Each oTmpSymbol In Me.oListofSymbols(j).Symbols
                    ' The row of symbol i is i + 2, since row 1 holds the column names.
                    iRow = i + 2
                    ' Rows whose symbol cell is empty, such as rows just cleared, are skipped.
                    If oGrid.TextMatrix(iRow, 1) <> "" Then
                        oTmpSymbol = Me.oListofSymbols(j).Symbols(i)

                        ' Symbol color rule: flat when there is no last price or no reference
                        ' price (Prev and IPO both 0), ceiling or floor color when the last equals
                        ' that limit, otherwise by the sign of Chg. For example Last 10.5, Ceiling
                        ' 13, Floor 7 and Chg 0.5 give UpColor.
                        If oTmpSymbol.Last = 0 OrElse (oTmpSymbol.Prev = 0 AndAlso oTmpSymbol.IPO = 0) Then
                            iNewColor = Me.m_NoChgColor
                        ElseIf oTmpSymbol.Last = oTmpSymbol.Ceiling Then
                            iNewColor = Me.m_CeilingColor
                        ElseIf oTmpSymbol.Last = oTmpSymbol.Floor Then
                            iNewColor = Me.m_FloorColor
                        Else
                            iNewColor = GetCompareColor(0, oTmpSymbol.Chg)
                        End If

                        RefreshFontColor(CByte(iRow), 1, iNewColor, j)

                        ' The change column always follows only the sign of Chg, even at ceiling
                        ' or floor.
                        oComColor = GetCompareColor(0, oTmpSymbol.Chg)
                        RefreshFontColor(CByte(iRow), 3, oComColor, j)

                        ' Column 2 takes the measure color while swapped, or the symbol color
                        ' while it shows the price.
                        If oGrid.TextMatrix(1, 2) <> "Last" Then
                            Select Case Me.m_MostActiveType
                                Case MostActType.Trade
                                    RefreshFontColor(CByte(iRow), 2, Me.m_ValueColor, j)
                                Case MostActType.Value
                                    RefreshFontColor(CByte(iRow), 2, Me.m_ValueColor, j)
                                Case MostActType.Volume
                                    RefreshFontColor(CByte(iRow), 2, Me.m_VolumeColor, j)
                            End Select
                        Else
                            RefreshFontColor(CByte(iRow), 2, iNewColor, j)
                        End If
                    End If

                    i = i + 1
                    ' Stops once the row index passes the grid's Rows, so list entries beyond the
                    ' visible rows are left alone.
                    If iRow > oGrid.Rows Then
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetFontColor ", ex.Message)
        Finally
            Me.FlagDo = True
        End Try
    End Sub

    ''' <summary>
    ''' Repaints the column 2 header cell of each grid currently showing the measure; i tracks the
    ''' grid index because For Each gives none.
    ''' </summary>
    Private Sub SetSortHeaderBgColor()
        Dim i As Integer

        Try
            i = 0

            For Each oGrid As clsGridList.clsGridList In Me.oListsOfGridList.oGrids
                If oGrid.TextMatrix(1, 2) <> "Last" Then
                    RefreshBgColor(1, 2, Me.m_SortHeaderBgColor, CByte(i))
                End If

                i = i + 1
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetSortHeaderBgColor ", ex.Message)
        End Try
    End Sub

    Public Delegate Sub ClearAtColHandler()
    ''' <summary>
    ''' Run on the UI thread through Invoke by ClearDataAtCol, so the repaint after a clear never
    ''' touches the control from the timer thread.
    ''' </summary>
    Private Sub ClearAtColProcess()
        Try
            Me.PictureBox1.Refresh()
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ClearAtColProcess ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Blanks rows 2 to Rows + 1 of grid k and empties both collections of list k. The timer can
    ''' call this from its own thread, so it waits for a DataIn under way to finish, and the repaint
    ''' goes through Invoke.
    ''' </summary>
    Private Sub ClearDataAtCol(ByVal k As Byte)
        Try
            Dim oGrid As clsGridList.clsGridList = Me.oListsOfGridList.oGrids(k)

            SyncLock Me.oListofSymbols
                ' Blanks from the bottom data row up to row 2; row 1 keeps the column names.
                For i As Integer = Me.m_Row + 1 To 2 Step -1
                    oGrid.TextMatrix(i, 1) = ""
                    oGrid.TextMatrix(i, 2) = ""
                    oGrid.TextMatrix(i, 3) = ""
                Next

                Me.oListofSymbols(k).Symbols.Clear()
                Me.oListofSymbols(k).dictSymbols.Clear()
            End SyncLock

            If bLoaded Then
                Me.Invoke(New ClearAtColHandler(AddressOf ClearAtColProcess))
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ClearDataAtCol ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Blanks rows 2 to Rows + 1 of every grid and empties all four lists, without the lock and
    ''' without a repaint; its callers repaint afterwards.
    ''' </summary>
    Private Sub ClearAllData()
        Try
            Dim oGrid As clsGridList.clsGridList

            For i As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                oGrid = Me.oListsOfGridList.oGrids(i)

                For j As Integer = Me.m_Row + 1 To 2 Step -1
                    oGrid.TextMatrix(j, 1) = ""
                    oGrid.TextMatrix(j, 2) = ""
                    oGrid.TextMatrix(j, 3) = ""
                Next
            Next

            For k As Byte = 0 To 3
                ' Both collections of a list are always emptied together, which keeps the list and
                ' the dictionary in step.
                Me.oListofSymbols(k).Symbols.Clear()
                Me.oListofSymbols(k).dictSymbols.Clear()
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ClearAllData ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Switches borders on for all eight grids and gives them the grid color; the caller repaints.
    ''' </summary>
    Private Sub SetGridColor()
        Dim oGrid As clsGridList.clsGridList = Nothing

        Try
            For i As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                oGrid = Me.oListsOfGridList.oGrids(i)
                Dim oHead As clsGridList.clsGridList = Me.oListsOfGridList.oHeads(i)
                oGrid.Border = True
                oGrid.BorderColor = Me.m_GridColor

                oHead.Border = True
                oHead.BorderColor = Me.m_GridColor
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetGridColor ", ex.Message)
        Finally
            oGrid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sets the background on grids, heads, the picture box and the control.
    ''' </summary>
    Private Sub SetBgColor()
        Dim oGrid As clsGridList.clsGridList = Nothing

        Try
            For i As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                oGrid = Me.oListsOfGridList.oGrids(i)
                Dim oHead As clsGridList.clsGridList = Me.oListsOfGridList.oHeads(i)
                oGrid.BackColor = Me.m_BgColor
                oHead.BackColor = Me.m_BgColor
            Next
            Me.PictureBox1.BackColor = Me.m_BgColor
            Me.BackColor = Me.m_BgColor
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetBgColor ", ex.Message)
        Finally
            oGrid = Nothing
        End Try
    End Sub

    Private Sub SetFontName()
        Dim oGrid As clsGridList.clsGridList = Nothing

        Try
            For i As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                oGrid = Me.oListsOfGridList.oGrids(i)
                Dim oHead As clsGridList.clsGridList = Me.oListsOfGridList.oHeads(i)
                oGrid.FontName = Me.m_FontName
                oHead.FontName = Me.m_FontName
            Next

            ' The period boxes and countdown labels always use 8-point bold in the chosen face,
            ' independent of FontSize.
            Dim oFont As Font = New Font(Me.m_FontName, 8, FontStyle.Bold)
            Me.tbSetTime1.Font = oFont
            Me.tbSetTime2.Font = oFont
            Me.tbSetTime3.Font = oFont
            Me.tbSetTime4.Font = oFont

            Me.lbMin1.Font = oFont
            Me.lbMin2.Font = oFont
            Me.lbMin3.Font = oFont
            Me.lbMin4.Font = oFont
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetFontName ", ex.Message)
        Finally
            oGrid = Nothing
        End Try
    End Sub

    Private Sub SetFontSize()
        Dim oGrid As clsGridList.clsGridList = Nothing

        Try
            For i As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                oGrid = Me.oListsOfGridList.oGrids(i)
                Dim oHead As clsGridList.clsGridList = Me.oListsOfGridList.oHeads(i)
                oGrid.FontSize = Me.m_FontSize
                ' Head grids stay at size 10 whatever FontSize is; only the data grids follow it.
                oHead.FontSize = 10
            Next

            ' Rebuilt with the current face so a size change never alters the period boxes and
            ' labels.
            Dim oFont As Font = New Font(Me.m_FontName, 8, FontStyle.Bold)

            Me.tbSetTime1.Font = oFont
            Me.tbSetTime2.Font = oFont
            Me.tbSetTime3.Font = oFont
            Me.tbSetTime4.Font = oFont

            Me.lbMin1.Font = oFont
            Me.lbMin2.Font = oFont
            Me.lbMin3.Font = oFont
            Me.lbMin4.Font = oFont
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetFontSize ", ex.Message)
        Finally
            oGrid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Swaps column 2 of grid k between the last price and the measure, then rewrites column 2 of
    ''' every row from the list so the values match the new header. The header text is the swap
    ''' state: cell (1, 2) reading Last means price view, and many methods test that string. A k
    ''' beyond the grid count does nothing, and FlagDo is False throughout.
    ''' </summary>
    Private Sub SetViewStyle(ByVal k As Integer)
        Me.FlagDo = False
        Dim oGrid As clsGridList.clsGridList = Nothing
        Dim iRow As Integer = 2
        Dim iNewColor As System.Drawing.Color = New System.Drawing.Color
        Dim oComColor As System.Drawing.Color = New System.Drawing.Color

        Try
            If k < Me.oListsOfGridList.oGrids.Count Then
                oGrid = Me.oListsOfGridList.oGrids(k)

                ' Price view becomes measure view with the sort background; measure view goes back
                ' to Last with the header background.
                If oGrid.TextMatrix(1, 2) = "Last" Then
                    Select Case Me.m_MostActiveType
                        Case MostActType.Trade
                            oGrid.TextMatrix(1, 2) = Me.arrColNameTrade(4)
                        Case MostActType.Value
                            oGrid.TextMatrix(1, 2) = Me.arrColNameValue(4)
                        Case MostActType.Volume
                            oGrid.TextMatrix(1, 2) = Me.arrColNameVolume(4)
                    End Select
                    oGrid.BackColorMatrix(1, 2) = Me.m_SortHeaderBgColor
                Else
                    oGrid.BackColorMatrix(1, 2) = Me.m_HeaderBgColor
                    oGrid.TextMatrix(1, 2) = "Last"
                End If

                Dim dblValue As Double
                Dim lngVolume As Long

                For Each oTmpSymbol As clsSymbol In Me.oListofSymbols(k).Symbols
                    If oTmpSymbol.Symbol <> "" Then
                        With oTmpSymbol
                            If .Last = 0 OrElse (.Prev = 0 AndAlso .IPO = 0) Then
                                iNewColor = Me.m_NoChgColor
                            ElseIf .Last = .Ceiling Then
                                iNewColor = Me.m_CeilingColor
                            ElseIf .Last = .Floor Then
                                iNewColor = Me.m_FloorColor
                            Else
                                iNewColor = GetCompareColor(0, .Chg)
                            End If
                            oGrid.ForeColorMatrix(iRow, 1) = iNewColor

                            oComColor = GetCompareColor(0, .Chg)
                            oGrid.ForeColorMatrix(iRow, 3) = oComColor

                            If oGrid.TextMatrix(1, 2) <> "Last" Then
                                Select Case Me.m_MostActiveType
                                    Case MostActType.Trade
                                        oGrid.ForeColorMatrix(iRow, 2) = Me.m_ValueColor
                                        ' Trade shows the count of LE messages seen for the symbol
                                        ' in this period.
                                        oGrid.TextMatrix(iRow, 2) = Format(.Trade, "#,##0")
                                    Case MostActType.Value
                                        oGrid.ForeColorMatrix(iRow, 2) = Me.m_ValueColor
                                        ' Value is kept in price-times-lot units; multiplying by
                                        ' BoardLot and dividing by 1000 shows thousands, matching
                                        ' the K in the header. Value 3100 with BoardLot 100 shows
                                        ' 310.00.
                                        dblValue = .Value * .BoardLot / 1000
                                        oGrid.TextMatrix(iRow, 2) = Format(dblValue, "#,##0.00")
                                    Case MostActType.Volume
                                        oGrid.ForeColorMatrix(iRow, 2) = Me.m_VolumeColor
                                        ' Volume 25 with BoardLot 100 shows 2,500 when
                                        ' DisplayVolume is False and 25 when it is True.
                                        If Not Me.m_DisplayVolume Then
                                            lngVolume = CLng(.Volume * .BoardLot)
                                            oGrid.TextMatrix(iRow, 2) = Format(lngVolume, "#,##0")
                                        Else
                                            oGrid.TextMatrix(iRow, 2) = Format(.Volume, "#,##0")
                                        End If
                                End Select
                                ' Measure cells are not underlined; price cells are, like the
                                ' other cells that raise DoubleClickColumn.
                                oGrid.TextUnderlineMatrix(iRow, 2) = False
                            Else
                                oGrid.TextUnderlineMatrix(iRow, 2) = True
                                oGrid.ForeColorMatrix(iRow, 2) = iNewColor
                                oGrid.TextMatrix(iRow, 2) = Format(.Last, "#,##0.00")
                            End If
                        End With
                    End If

                    iRow = iRow + 1
                    ' Stops once the row index passes the grid's Rows, as AddDataToGrid does.
                    If iRow > oGrid.Rows Then
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetViewStyle ", ex.Message)
        Finally
            Me.FlagDo = True
            oGrid = Nothing
        End Try
    End Sub

    Private Sub PictureBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
        ' Lets the host know this control was clicked.
        RaiseEvent Actived()
    End Sub

    ''' <summary>
    ''' Uses each grid's RowSel and ColSel as left by the mouse-down handling. DoubleClickColumn is
    ''' raised for every grid whose selected data cell is a filled change cell, or a filled price
    ''' cell while column 2 reads Last; the symbol comes from column 1 of that row.
    ''' </summary>
    Private Sub PictureBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDoubleClick
        Try
            Dim m As Integer = 0
            Dim n As Integer = 0

            For Each oGrid As clsGridList.clsGridList In Me.oListsOfGridList.oGrids
                m = CInt(oGrid.RowSel)
                n = CInt(oGrid.ColSel)

                ' Row 1 holds the column names, so only rows above 1 count.
                If m > 1 AndAlso n = 3 AndAlso oGrid.TextMatrix(m, n) <> "" Then
                    RaiseEvent DoubleClickColumn(oGrid.TextMatrix(m, 1), CByte(m), CByte(n))
                ElseIf m > 1 AndAlso n = 2 AndAlso oGrid.TextMatrix(1, 2) = "Last" AndAlso oGrid.TextMatrix(m, n) <> "" Then
                    RaiseEvent DoubleClickColumn(oGrid.TextMatrix(m, 1), CByte(m), CByte(n))
                End If
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub PictureBox1_MouseDoubleClick ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' First pass: any grid that reports the press through OnMouseDown and has row 1, column 2
    ''' selected gets its column 2 swapped and the box repainted. Then each grid is tested again in
    ''' order, with an added check that X lies inside its own span; a press on a filled symbol cell
    ''' raises Drag with the trimmed symbol and its current color.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        Try
            Dim i As Integer = 0
            Dim m As Integer = 0
            Dim n As Integer = 0
            Dim oGrid As clsGridList.clsGridList = Nothing

            For Each oGrid In Me.oListsOfGridList.oGrids
                If Not oGrid Is Nothing AndAlso oGrid.OnMouseDown(e.X, e.Y) Then
                    m = CInt(oGrid.RowSel)
                    n = CInt(oGrid.ColSel)

                    If m = 1 AndAlso n = 2 Then
                        Call Me.SetViewStyle(i)
                        Me.PictureBox1.Refresh()
                    End If
                End If

                ' Tracks the grid index, since For Each gives none, so SetViewStyle gets the right
                ' k.
                i = i + 1
            Next

            ' Each grid's OnMouseDown is called a second time here. The first grid that yields a
            ' drag ends the handler, so later grids are not tested.
            oGrid = Me.oListsOfGridList.oGrids(0)
            If oGrid.OnMouseDown(e.X, e.Y) AndAlso e.X >= oGrid.LeftPos AndAlso e.X <= oGrid.LeftPos + oGrid.Width Then
                m = CInt(oGrid.RowSel)
                n = CInt(oGrid.ColSel)

                If m > 1 AndAlso n = 1 AndAlso oGrid.TextMatrix(m, n) <> "" Then
                    RaiseEvent Drag(Trim(oGrid.TextMatrix(m, n)), oGrid.ForeColorMatrix(m, n))
                    Exit Sub
                End If
            End If

            oGrid = Me.oListsOfGridList.oGrids(1)
            If oGrid.OnMouseDown(e.X, e.Y) AndAlso e.X >= oGrid.LeftPos AndAlso e.X <= oGrid.LeftPos + oGrid.Width Then
                m = CInt(oGrid.RowSel)
                n = CInt(oGrid.ColSel)

                If m > 1 AndAlso n = 1 AndAlso oGrid.TextMatrix(m, n) <> "" Then
                    RaiseEvent Drag(Trim(oGrid.TextMatrix(m, n)), oGrid.ForeColorMatrix(m, n))
                    Exit Sub
                End If
            End If

            oGrid = Me.oListsOfGridList.oGrids(2)
            If oGrid.OnMouseDown(e.X, e.Y) AndAlso e.X >= oGrid.LeftPos AndAlso e.X <= oGrid.LeftPos + oGrid.Width Then
                m = CInt(oGrid.RowSel)
                n = CInt(oGrid.ColSel)

                If m > 1 AndAlso n = 1 AndAlso oGrid.TextMatrix(m, n) <> "" Then
                    RaiseEvent Drag(Trim(oGrid.TextMatrix(m, n)), oGrid.ForeColorMatrix(m, n))
                    Exit Sub
                End If
            End If

            oGrid = Me.oListsOfGridList.oGrids(3)
            If oGrid.OnMouseDown(e.X, e.Y) AndAlso e.X >= oGrid.LeftPos AndAlso e.X <= oGrid.LeftPos + oGrid.Width Then
                m = CInt(oGrid.RowSel)
                n = CInt(oGrid.ColSel)

                If m > 1 AndAlso n = 1 AndAlso oGrid.TextMatrix(m, n) <> "" Then
                    RaiseEvent Drag(Trim(oGrid.TextMatrix(m, n)), oGrid.ForeColorMatrix(m, n))
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub PictureBox1_MouseDown ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the move to the first grid whose horizontal span holds X; the grid's own MouseOver
    ''' and MouseLeave events then run the handlers below. The tests run from grid 1 to grid 4, so
    ''' where spans touch, the left grid wins.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        Try
            If Not Me.oGridList1 Is Nothing AndAlso e.X >= Me.oGridList1.LeftPos AndAlso e.X <= (Me.oGridList1.LeftPos + Me.oGridList1.Width) Then
                Call Me.oGridList1.OnMouseOver(e.X, e.Y)
            ElseIf Not Me.oGridList2 Is Nothing AndAlso e.X >= Me.oGridList2.LeftPos AndAlso e.X <= (Me.oGridList2.LeftPos + Me.oGridList2.Width) Then
                Call Me.oGridList2.OnMouseOver(e.X, e.Y)
            ElseIf Not Me.oGridList3 Is Nothing AndAlso e.X >= Me.oGridList3.LeftPos AndAlso e.X <= (Me.oGridList3.LeftPos + Me.oGridList3.Width) Then
                Call Me.oGridList3.OnMouseOver(e.X, e.Y)
            ElseIf Not Me.oGridList4 Is Nothing AndAlso e.X >= Me.oGridList4.LeftPos AndAlso e.X <= (Me.oGridList4.LeftPos + Me.oGridList4.Width) Then
                Call Me.oGridList4.OnMouseOver(e.X, e.Y)
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub PictureBox1_MouseMove ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every paint redraws all eight grids with the paint Graphics, columns then rows, data grid
    ''' before head. The fixed bound 0 to 3 matches the four grids made in the constructor.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim oGrid As clsGridList.clsGridList = Nothing

        Try
            For i As Byte = 0 To 3
                oGrid = Me.oListsOfGridList.oGrids(i)
                Dim oHead As clsGridList.clsGridList = Me.oListsOfGridList.oHeads(i)
                oGrid.DrawColumns(e.Graphics)
                oGrid.DrawRows(e.Graphics)
                oHead.DrawColumns(e.Graphics)
                oHead.DrawRows(e.Graphics)
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub PictureBox1_Paint ", ex.Message)
        Finally
            oGrid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Places head k at k times (head width + 2), and its data grid at the same left, just below
    ''' the head with a 2-pixel gap. With heads 200 pixels wide the lefts are 0, 202, 404 and 606.
    ''' Each head steps by its own width, so the layout only lines up when all heads are equally
    ''' wide, as ReSizePictureBox makes them.
    ''' </summary>
    Private Sub SetGridPosition()
        Dim oHead As clsGridList.clsGridList = Nothing

        Try
            For i As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                Dim oGrid As clsGridList.clsGridList = Me.oListsOfGridList.oGrids(i)
                oHead = Me.oListsOfGridList.oHeads(i)
                oHead.LeftPos = CLng(i * Me.CalGridPos(oHead.Width, i))
                oGrid.TopPos = CLng(oHead.Height + 2)
                oGrid.LeftPos = oHead.LeftPos
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetGridPosition ", ex.Message)
        Finally
            oHead = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns GridWidth + 2 for any k when at least one grid exists, and 0 when there are none;
    ''' SetGridPosition multiplies the result by the grid index.
    ''' </summary>
    Private Function CalGridPos(ByVal GridWidth As Double, ByVal k As Byte) As Double
        Try
            Dim iStartPos As Double = 0

            For i As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                iStartPos = GridWidth + 2
            Next

            Return iStartPos
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Function CalGridPos ", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the four data grids, the four heads and the four symbol lists; nothing is drawn until
    ''' LoadControl. An error here is raised as SendErrorMsg, which no host can have handled yet,
    ''' because the constructor has not returned.
    ''' </summary>
    Public Sub New()
        Try
            InitializeComponent()

            Dim oHead As clsGridList.clsGridList = Nothing
            oGridList1 = New clsGridList.clsGridList
            oGridList2 = New clsGridList.clsGridList
            oGridList3 = New clsGridList.clsGridList
            oGridList4 = New clsGridList.clsGridList

            ' m_Col is 4, so heads 0 to 3 and lists 0 to 3 are made, matching the fixed size of
            ' oListofSymbols.
            For i As Byte = 1 To CByte(Me.m_Col)
                oHead = New clsGridList.clsGridList
                Me.oListsOfGridList.oHeads.Add(oHead)
                Me.oListofSymbols(i - 1) = New clsListOfSymbols
            Next

            ' Adding in field order makes oGrids(k) the same object as oGridList(k + 1), which the
            ' mouse handlers depend on.
            Me.oListsOfGridList.oGrids.Add(Me.oGridList1)
            Me.oListsOfGridList.oGrids.Add(Me.oGridList2)
            Me.oListsOfGridList.oGrids.Add(Me.oGridList3)
            Me.oListsOfGridList.oGrids.Add(Me.oGridList4)
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub New ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates one Graphics for PictureBox1, disposing the one before, and hands it to all eight
    ''' grids. SetSizeControl and SetMinWidthColumn measure text with it, so it must exist before
    ''' they run. Resize calls this again after the box changes size.
    ''' </summary>
    Private Sub GetDC()
        Try
            If Not Me.gDC Is Nothing Then Me.gDC.Dispose()
            Me.gDC = Graphics.FromHwnd(Me.PictureBox1.Handle)

            For i As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                Me.oListsOfGridList.oHeads(i).gDC = Me.gDC
                Me.oListsOfGridList.oGrids(i).gDC = Me.gDC
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub GetDC ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the column 2 sample by type, since a deal count, a value and a volume differ in width;
    ''' the symbol and change samples are fixed. Must run before SetMinWidthColumn.
    ''' </summary>
    Private Sub SetArrTextColumn()
        Try
            arrTextCol(0) = ""
            arrTextCol(1) = "CHARANXXXXX"  'Stock

            Select Case m_MostActiveType
                Case MostActType.Trade
                    arrTextCol(2) = "000.00"
                Case MostActType.Value
                    arrTextCol(2) = "000,000.00"
                Case MostActType.Volume
                    arrTextCol(2) = "00,000,000"
            End Select

            arrTextCol(3) = "00.00"
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetArrTextColumn ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds Rows blank data rows to each grid, so rows 2 to Rows + 1 exist, with symbols left
    ''' aligned and numbers right aligned. Must run after DrawHeadTable, which adds row 1.
    ''' </summary>
    Private Sub DrawRow()
        Dim oGrid As clsGridList.clsGridList = Nothing

        Try
            For i As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                oGrid = Me.oListsOfGridList.oGrids(i)
                Dim k As Integer = 2
                For j As Byte = 1 To CByte(Me.m_Row)
                    oGrid.AddItem("")
                    oGrid.TextAlignMatrix(k, 1) = clsGridList.TextAlign.LeftTop
                    oGrid.TextAlignMatrix(k, 2) = clsGridList.TextAlign.RightBottom
                    oGrid.TextAlignMatrix(k, 3) = clsGridList.TextAlign.RightBottom
                    k = k + 1
                Next
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub DrawRow ", ex.Message)
        Finally
            oGrid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Colors row 1, columns 1 to 3, of each data grid through RefreshFontColor, so each changed
    ''' cell is redrawn at once. The loop count comes from oHeads, which has the same four entries
    ''' as oGrids.
    ''' </summary>
    Private Sub SetFontHeaderColor()
        For k As Byte = 0 To Me.oListsOfGridList.oHeads.Count - 1
            For jCol As Byte = 1 To arrColTrade.Length - 1
                Call Me.RefreshFontColor(1, jCol, Me.m_FontHeaderColor, k)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Column 2's header keeps the sort background while it shows the measure; only a header
    ''' reading Last takes the new color.
    ''' </summary>
    Private Sub SetHeaderBgColor()
        For k As Byte = 0 To Me.oListsOfGridList.oHeads.Count - 1
            For j As Byte = 1 To arrColTrade.Length - 1
                If j <> 2 Then
                    Call Me.RefreshBgColor(1, j, Me.m_HeaderBgColor, k)
                Else
                    If Me.oListsOfGridList.oGrids(k).TextMatrix(1, 2) = "Last" Then
                        Call Me.RefreshBgColor(1, j, Me.m_HeaderBgColor, k)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Colors the countdown labels and the single row of each head grid. The cells are not redrawn
    ''' here, so callers repaint.
    ''' </summary>
    Private Sub SetSubHeaderBgColor()
        Me.lbMin1.BackColor = Me.m_SubHeaderBgColor
        Me.lbMin2.BackColor = Me.m_SubHeaderBgColor
        Me.lbMin3.BackColor = Me.m_SubHeaderBgColor
        Me.lbMin4.BackColor = Me.m_SubHeaderBgColor

        Dim oHead As clsGridList.clsGridList

        For k As Byte = 0 To Me.oListsOfGridList.oHeads.Count - 1
            oHead = Me.oListsOfGridList.oHeads(k)
            For jCol As Byte = 1 To arrColTrade.Length - 1
                oHead.BackColorMatrix(1, jCol) = Me.m_SubHeaderBgColor
            Next
        Next
    End Sub

    ''' <summary>
    ''' Creates the repaint delay timer once, at 1000 ms, and leaves it stopped: Enabled followed by
    ''' Stop ends in the stopped state. Assigning the WithEvents field hooks its Elapsed handler.
    ''' </summary>
    Private Sub InitialTimer()
        Try
            If Me.tmRefreshPictureBox Is Nothing Then
                Me.tmRefreshPictureBox = New System.Timers.Timer
                Me.tmRefreshPictureBox.Interval = 1000
            End If
            Me.tmRefreshPictureBox.Enabled = True
            Me.tmRefreshPictureBox.Stop()
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub InitialTimer ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Setup order: the Graphics must exist before anything measures text; columns and the header
    ''' row come before data rows; sizes come before positions, and head positions before the boxes
    ''' placed on them; sample texts come before least widths, which come before column widths. Only
    ''' the first call builds; later calls just repaint and restart the countdowns.
    ''' </summary>
    Public Sub LoadControl()
        Try
            If Not Me.bLoaded Then
                Call Me.GetDC()
                Call Me.DrawHeadTable()
                Call Me.DrawRow()
                Call Me.SetTextBoxValue()
                Call Me.SetFontName()
                Call Me.SetFontSize()
                Call Me.SetBgColor()
                Call Me.SetGridColor()
                Call Me.SetSizeControl()
                Call Me.SetGridPosition()
                Call Me.SetControlPosition()
                Call Me.SetSubHeaderBgColor()
                Call Me.SetFontHeaderColor()
                Call Me.SetArrTextColumn()
                Call Me.SetMinWidthColumn()
                Call Me.ReSizePictureBox()
                Call Me.InitialTimer()
                ' One tick per second for the countdown; SetTime starts it.
                Me.tmTimer.Interval = 1000
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub Page Load ", ex.Message)
        Finally
            ' bLoaded is set even when a step failed, so from then on setters act on whatever was
            ' built.
            Me.bLoaded = True

            Me.PictureBox1.Refresh()
            ' The countdowns start only once everything else is in place.
            Call Me.SetTime()
        End Try
    End Sub

    Private Sub wcMostActiveByPeriod_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Countdown text for each period in HH:mm:ss. Each tmTimer tick lowers it by one second, and
    ''' SetTime or SetTimeN reload it from the period.
    ''' </summary>
    Private strTime1 As String = "00:00:00", strTime2 As String = "00:00:00", strTime3 As String = "00:00:00", strTime4 As String = "00:00:00"

    ''' <summary>
    ''' Loads all four countdowns from the periods, shows them in the labels and restarts tmTimer,
    ''' so the next tick comes a full second later. Periods up to 59 become 00:MM:00, so 5 gives
    ''' 00:05:00; larger ones go through CalculateMinute, so 90 gives 01:30:00.
    ''' </summary>
    Private Sub SetTime()
        Try
            Dim i As String = "00"

            If PeriodValue1 > 59 Then
                Me.strTime1 = CalculateMinute(CInt(PeriodValue1))
            Else
                i = CStr(PeriodValue1)
                ' Pads a one-digit minute count: 7 becomes 07, so the text is 00:07:00.
                If i.Length < 2 Then
                    i = "0" & i
                End If

                Me.strTime1 = "00" & ":" & i & ":" & "00"
            End If

            Dim j As String = "00"

            If PeriodValue2 > 59 Then
                Me.strTime2 = CalculateMinute(CInt(PeriodValue2))
            Else
                j = CStr(PeriodValue2)
                If j.Length < 2 Then
                    j = "0" & j
                End If

                Me.strTime2 = "00" & ":" & j & ":" & "00"
            End If

            Dim a As String = "00"

            If PeriodValue3 > 59 Then
                Me.strTime3 = CalculateMinute(CInt(PeriodValue3))
            Else
                a = CStr(PeriodValue3)
                If a.Length < 2 Then
                    a = "0" & a
                End If

                Me.strTime3 = "00" & ":" & a & ":" & "00"
            End If

            Dim b As String = "00"

            If PeriodValue4 > 59 Then
                Me.strTime4 = CalculateMinute(CInt(PeriodValue4))
            Else
                b = CStr(PeriodValue4)
                If b.Length < 2 Then
                    b = "0" & b
                End If

                Me.strTime4 = "00" & ":" & b & ":" & "00"
            End If

            ' Labels are set directly here, without Invoke.
            Me.lbMin1.Text = "Min(s) - " & Me.CheckFormatTime(Me.strTime1) & " Min(s)"

            Me.lbMin2.Text = "Min(s) - " & Me.CheckFormatTime(Me.strTime2) & " Min(s)"

            Me.lbMin3.Text = "Min(s) - " & Me.CheckFormatTime(Me.strTime3) & " Min(s)"

            Me.lbMin4.Text = "Min(s) - " & Me.CheckFormatTime(Me.strTime4) & " Min(s)"

            ' Stop before Start restarts the interval, so the first tick after a reload comes a
            ' whole second later.
            Me.tmTimer.Stop()
            Me.tmTimer.Start()
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetTime ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Normalizes a time text to two digits per part, so 0:5:0 becomes 00:05:00; an AM or PM found
    ''' after the first character is removed first. Text with fewer than three colon-separated parts
    ''' throws inside, the error is reported, and the text is returned as it stood after the AM/PM
    ''' step.
    ''' </summary>
    Private Function CheckFormatTime(ByVal txt As String) As String
        Dim strMessage As String = txt

        Try
            If InStr(txt, "AM", CompareMethod.Text) > 1 Then
                strMessage = Trim(txt.Replace("AM", ""))
            End If
            If InStr(txt, "PM", CompareMethod.Text) > 1 Then
                strMessage = Trim(txt.Replace("PM", ""))
            End If

            Dim strSpl() As String = Split(strMessage, ":")
            Dim strHour As String = strSpl(0)

            ' Each part is read as a number and written back with two digits, which also drops any
            ' spaces around it.
            strMessage = Format(CDbl(strHour), "00") & ":" & Format(CDbl(strSpl(1)), "00") & ":" & Format(CDbl(strSpl(2)), "00")
            strMessage = Trim(strMessage)
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Function CheckFormatTime ", ex.Message)
        End Try

        Return strMessage
    End Function

    ''' <summary>
    ''' Adds columns 1 to 3 to each head and data grid with widths in percent of the picture box, so
    ''' 9.8 percent of an 800-pixel box is 78 pixels, and hides the grids' own column headers. Then
    ''' adds row 1: blank bold cells in the head, and the column names in the data grid, where
    ''' column 2 starts as Last and is underlined as the swap link.
    ''' </summary>
    Private Sub DrawHeadTable()
        Dim oGrid As clsGridList.clsGridList = Nothing
        Dim oHead As clsGridList.clsGridList = Nothing

        Try
            For i As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                oGrid = Me.oListsOfGridList.oGrids(i)
                oHead = Me.oListsOfGridList.oHeads(i)
                For j As Byte = 1 To arrColTrade.Length - 1
                    Select Case Me.m_MostActiveType
                        Case MostActType.Trade
                            oHead.AddColumn("", CSng(Math.Round(arrColTrade(j) * Me.PictureBox1.Width / 100)))
                            oHead.ColumnHeaderVisible = False
                            oGrid.AddColumn("", CSng(Math.Round(arrColTrade(j) * Me.PictureBox1.Width / 100)))
                            oGrid.ColumnHeaderVisible = False
                        Case MostActType.Value
                            oHead.AddColumn("", CSng(Math.Round(arrColValue(j) * Me.PictureBox1.Width / 100)))
                            oHead.ColumnHeaderVisible = False
                            oGrid.AddColumn("", CSng(Math.Round(arrColValue(j) * Me.PictureBox1.Width / 100)))
                            oGrid.ColumnHeaderVisible = False
                        Case MostActType.Volume
                            oHead.AddColumn("", CSng(Math.Round(arrColVolume(j) * Me.PictureBox1.Width / 100)))
                            oHead.ColumnHeaderVisible = False
                            oGrid.AddColumn("", CSng(Math.Round(arrColVolume(j) * Me.PictureBox1.Width / 100)))
                            oGrid.ColumnHeaderVisible = False
                    End Select
                Next

                ' Row 1 of the data grid holds the column names and row 1 of the head holds the
                ' period box and label, so data starts at row 2.
                oHead.AddItem("")
                oGrid.AddItem("")

                For k As Byte = 1 To arrColTrade.Length - 1
                    oHead.TextMatrix(1, k) = ""
                    oHead.ForeColorMatrix(1, k) = Me.m_FontHeaderColor
                    oHead.BackColorMatrix(1, k) = Me.m_SubHeaderBgColor
                    oHead.FontBoldMatrix(1, k) = True

                    Select Case Me.m_MostActiveType
                        Case MostActType.Trade
                            oGrid.TextMatrix(1, k) = arrColNameTrade(k)
                        Case MostActType.Value
                            oGrid.TextMatrix(1, k) = arrColNameValue(k)
                        Case MostActType.Volume
                            oGrid.TextMatrix(1, k) = arrColNameVolume(k)
                    End Select
                    oGrid.ForeColorMatrix(1, k) = Me.m_FontHeaderColor
                    oGrid.BackColorMatrix(1, k) = Me.m_HeaderBgColor
                    oGrid.FontBoldMatrix(1, k) = True

                    If k = 2 Then
                        oGrid.TextUnderlineMatrix(1, k) = True
                    End If
                Next

                oHead.MergeColumnMatrix(1, 1) = 2
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Function DrawTable ", ex.Message)
        Finally
            oHead = Nothing
            oGrid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Keeps each grid's swap state across a type change: a grid showing the measure gets the new
    ''' type's measure name, while one showing Last keeps it.
    ''' </summary>
    Private Sub SetHeaderNew()
        For Each oGrid As clsGridList.clsGridList In Me.oListsOfGridList.oGrids
            If oGrid.TextMatrix(1, 2) <> "Last" Then
                oGrid.BackColorMatrix(1, 2) = Me.m_SortHeaderBgColor

                Select Case Me.m_MostActiveType
                    Case MostActType.Trade
                        oGrid.TextMatrix(1, 2) = arrColNameTrade(4)
                    Case MostActType.Value
                        oGrid.TextMatrix(1, 2) = arrColNameValue(4)
                    Case MostActType.Volume
                        oGrid.TextMatrix(1, 2) = arrColNameVolume(4)
                End Select
            Else
                oGrid.BackColorMatrix(1, 2) = Me.m_HeaderBgColor
                oGrid.TextMatrix(1, 2) = "Last"
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writing the boxes fires TextChanged, which passes the same values back through
    ''' ChkValueChange; equal values change nothing.
    ''' </summary>
    Private Sub SetTextBoxValue()
        Try
            Me.tbSetTime1.Text = CStr(Me.PeriodValue1)

            Me.tbSetTime2.Text = CStr(Me.PeriodValue2)

            Me.tbSetTime3.Text = CStr(Me.PeriodValue3)

            Me.tbSetTime4.Text = CStr(Me.PeriodValue4)
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetTextBoxValue ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Has no declared return type, so it returns Object: numeric text comes back as the string and
    ''' is converted by the field it is assigned to, while empty or non-numeric text gives 0, so a
    ''' missing field reads as zero.
    ''' </summary>
    Private Function ChkVal(ByVal Value As String)
        Try
            If Value = "" OrElse Not IsNumeric(Value) Then
                Value = 0
            End If

            Return Value
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Function ChkVal ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fixed culture for the date and time strings the countdown writes before parsing them back.
    ''' </summary>
    Private oGlobalCulture As System.Globalization.CultureInfo = New Globalization.CultureInfo("en-GB")
    ''' <summary>
    ''' Gate for DataIn: while it is False messages are dropped. DataIn clears it while it works,
    ''' and rebuilds of data or layout clear it around their steps.
    ''' </summary>
    Private FlagDo As Boolean = True

    ''' <summary>
    ''' Entry point for raw message text from the host; only messages whose type is LE are applied.
    ''' The call runs on the host's thread and touches grid contents directly, while the repaint
    ''' goes through the delay timer.
    ''' </summary>
    Public Sub DataIn(ByVal Text As String)
        ' Outside the Try, so a dropped message does not run the Finally below.
        If Text = "" OrElse Not FlagDo OrElse Not bStopAuth Then Exit Sub

        Try
            oMsg = New Message
            ' Parsing is done by the Message class; this code only reads its type and fields.
            oMsg.DataInMsg(Text)

            If oMsg.MsgType <> "LE" Then
                Exit Sub
            Else
                ' Cleared only for LE messages, so another call that arrives while this one runs
                ' is dropped; Finally sets it back.
                FlagDo = False
            End If

            ' The same message updates all four periods in order 0 to 3. SortData redraws only
            ' after the last one. The lock keeps ClearDataAtCol out of the lists meanwhile.
            SyncLock Me.oListofSymbols
                For g As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                    Call Me.SortData(Text, g)
                Next
            End SyncLock
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub DataIn ", ex.Message)
        Finally
            oMsg = Nothing
            FlagDo = True
        End Try
    End Sub

    ''' <summary>
    ''' Applies the parsed message to list k and, for the last k, sorts and redraws every list. All
    ''' types take Last, Prev and Change by field name, and Ceiling, Floor, BoardLot and IPO by
    ''' position from the end of the field list: count minus 3, 2, 5 and 7. How the measure adds up
    ''' depends on the type.
    ''' </summary>
    Private Sub SortData(ByVal Text As String, ByVal k As Byte)
        Try
            ' The symbol name is the key in both the list and the dictionary.
            Dim strSymbol As String = Me.oMsg.GetValue(Message.SET_LE.ID)

            '----------------------------------------------------
            Select Case Me.m_MostActiveType
                ' Value: Value adds this trade's volume times its last price, so the ranking
                ' follows turnover within the period; trades of 100 at 10 and 200 at 10.5 give
                ' 1000 + 2100 = 3100. Volume holds only the latest trade.
                Case MostActType.Value

                    ' A known symbol is found by FindIndex, updated in place and stored back at
                    ' the same index.
                    If Me.oListofSymbols(k).CheckSymbolInList(strSymbol) Then
                        Dim oTmpSymbol As clsSymbol = Nothing
                        Dim index As Integer = 0
                        index = Me.oListofSymbols(k).FindIndex(strSymbol)
                        oTmpSymbol = Me.oListofSymbols(k).Symbols(index)

                        With oTmpSymbol
                            .Symbol = strSymbol
                            '-----------------------------
                            .Last = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Last))
                            '-----------------------------
                            .Prev = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Prev))
                            '-----------------------------
                            .Chg = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Change))
                            '-----------------------------------------------
                            .Ceiling = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 3))
                            '-----------------------------------------------
                            .Floor = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 2))
                            '-----------------------------
                            .Volume = ChkVal(Me.oMsg.GetValue(Message.SET_LE.TradeVolume))
                            '-----------------------------
                            .Value += .Volume * .Last
                            '-----------------------------------------------
                            .BoardLot = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 5))
                            '-----------------------------
                            .IPO = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 7))
                            '-----------------------------------------------
                            If .Prev = 0 AndAlso .IPO = 0 Then
                                ' No previous close and no IPO price leaves no reference, so the
                                ' change is 0, and AddDataToGrid shows N/A.
                                .Chg = 0
                            ElseIf .Prev = 0 AndAlso .IPO <> 0 Then
                                ' No previous close but an IPO price: the change is measured from
                                ' the IPO price, so Last 12.5 and IPO 10 give 2.5.
                                .Chg = .Last - .IPO
                            End If
                        End With

                        Me.oListofSymbols(k).Symbols(index) = oTmpSymbol
                    Else
                        ' A new symbol starts its sums from zero. No records its order of arrival,
                        ' and the symbol goes into both the list and the dictionary.
                        Dim oTmpSymbol As clsSymbol = New clsSymbol

                        With oTmpSymbol
                            .Symbol = strSymbol
                            '-----------------------------
                            .Last = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Last))
                            '-----------------------------
                            .Prev = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Prev))
                            '-----------------------------
                            .Chg = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Change))
                            '-----------------------------------------------
                            .Ceiling = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 3))
                            '-----------------------------------------------
                            .Floor = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 2))
                            '-----------------------------
                            .Volume = ChkVal(Me.oMsg.GetValue(Message.SET_LE.TradeVolume))
                            '-----------------------------
                            .Value += .Volume * .Last
                            '-----------------------------------------------
                            .BoardLot = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 5))
                            '-----------------------------
                            .IPO = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 7))
                            '-----------------------------
                            .No = Me.oListofSymbols(k).Symbols.Count + 1
                            '-----------------------------------------------
                            If .Prev = 0 AndAlso .IPO = 0 Then
                                .Chg = 0
                            ElseIf .Prev = 0 AndAlso .IPO <> 0 Then
                                .Chg = .Last - .IPO
                            End If
                        End With

                        Me.oListofSymbols(k).Symbols.Add(oTmpSymbol)
                        Me.oListofSymbols(k).dictSymbols.Add(oTmpSymbol.Symbol, oTmpSymbol)
                    End If

                ' Volume: Volume adds each trade's volume, so trades of 100 and 250 rank the
                ' symbol by 350; Value holds only this trade's volume times last.
                Case MostActType.Volume

                    If Me.oListofSymbols(k).CheckSymbolInList(strSymbol) Then
                        Dim oTmpSymbol As clsSymbol = Nothing
                        Dim index As Integer = 0
                        index = Me.oListofSymbols(k).FindIndex(strSymbol)
                        oTmpSymbol = Me.oListofSymbols(k).Symbols(index)

                        With oTmpSymbol
                            .Symbol = strSymbol
                            '-----------------------------
                            .Last = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Last))
                            '-----------------------------
                            .Prev = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Prev))
                            '-----------------------------
                            .Chg = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Change))
                            '-----------------------------------------------
                            .Ceiling = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 3))
                            '-----------------------------------------------
                            .Floor = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 2))
                            '-----------------------------
                            .Volume += ChkVal(Me.oMsg.GetValue(Message.SET_LE.TradeVolume))
                            '-----------------------------
                            .Value = ChkVal(Me.oMsg.GetValue(Message.SET_LE.TradeVolume)) * .Last
                            '-----------------------------------------------
                            .BoardLot = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 5))
                            '-----------------------------
                            .IPO = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 7))
                            '-----------------------------------------------
                            If .Prev = 0 AndAlso .IPO = 0 Then
                                .Chg = 0
                            ElseIf .Prev = 0 AndAlso .IPO <> 0 Then
                                .Chg = .Last - .IPO
                            End If
                        End With

                        Me.oListofSymbols(k).Symbols(index) = oTmpSymbol
                    Else
                        Dim oTmpSymbol As clsSymbol = New clsSymbol

                        With oTmpSymbol
                            .Symbol = strSymbol
                            '-----------------------------
                            .Last = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Last))
                            '-----------------------------
                            .Prev = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Prev))
                            '-----------------------------
                            .Chg = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Change))
                            '-----------------------------------------------
                            .Ceiling = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 3))
                            '-----------------------------------------------
                            .Floor = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 2))
                            '-----------------------------
                            .Volume += ChkVal(Me.oMsg.GetValue(Message.SET_LE.TradeVolume))
                            '-----------------------------
                            .Value = ChkVal(Me.oMsg.GetValue(Message.SET_LE.TradeVolume)) * .Last
                            '-----------------------------------------------
                            .BoardLot = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 5))
                            '-----------------------------
                            .IPO = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 7))
                            '-----------------------------
                            .No = Me.oListofSymbols(k).Symbols.Count + 1
                            '-----------------------------------------------
                            If .Prev = 0 AndAlso .IPO = 0 Then
                                .Chg = 0
                            ElseIf .Prev = 0 AndAlso .IPO <> 0 Then
                                .Chg = .Last - .IPO
                            End If
                        End With

                        Me.oListofSymbols(k).Symbols.Add(oTmpSymbol)
                        Me.oListofSymbols(k).dictSymbols.Add(oTmpSymbol.Symbol, oTmpSymbol)
                    End If

                ' Trade: Trade goes up by one per LE message, so a symbol seen 7 times in the
                ' period ranks by 7; Volume and Value describe only the latest trade.
                Case MostActType.Trade

                    If Me.oListofSymbols(k).CheckSymbolInList(strSymbol) Then
                        Dim oTmpSymbol As clsSymbol = Nothing
                        Dim index As Integer = 0
                        index = Me.oListofSymbols(k).FindIndex(strSymbol)
                        oTmpSymbol = Me.oListofSymbols(k).Symbols(index)

                        With oTmpSymbol
                            .Symbol = strSymbol
                            '-----------------------------
                            .Last = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Last))
                            '-----------------------------
                            .Prev = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Prev))
                            '-----------------------------
                            .Chg = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Change))
                            '-----------------------------------------------
                            .Ceiling = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 3))
                            '-----------------------------------------------
                            .Floor = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 2))
                            '-----------------------------
                            .Volume = ChkVal(Me.oMsg.GetValue(Message.SET_LE.TradeVolume))
                            '-----------------------------------------------
                            .BoardLot = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 5))
                            '-----------------------------
                            .IPO = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 7))
                            '-----------------------------
                            .Value = .Volume * .Last
                            '-----------------------------
                            .Trade += 1
                            '-----------------------------------------------
                            If .Prev = 0 AndAlso .IPO = 0 Then
                                .Chg = 0
                            ElseIf .Prev = 0 AndAlso .IPO <> 0 Then
                                .Chg = .Last - .IPO
                            End If
                        End With

                        Me.oListofSymbols(k).Symbols(index) = oTmpSymbol
                    Else
                        Dim oTmpSymbol As clsSymbol = New clsSymbol

                        With oTmpSymbol
                            .Symbol = strSymbol
                            '-----------------------------
                            .Last = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Last))
                            '-----------------------------
                            .Prev = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Prev))
                            '-----------------------------
                            .Chg = ChkVal(Me.oMsg.GetValue(Message.SET_LE.Change))
                            '-----------------------------------------------
                            .Ceiling = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 3))
                            '-----------------------------------------------
                            .Floor = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 2))
                            '-----------------------------
                            .Volume = ChkVal(Me.oMsg.GetValue(Message.SET_LE.TradeVolume))
                            '-----------------------------------------------
                            .BoardLot = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 5))
                            '-----------------------------
                            .IPO = ChkVal(Me.oMsg.GetValue(Me.oMsg.GetFieldCount - 7))
                            '-----------------------------
                            .Value = .Volume * .Last
                            '-----------------------------
                            .Trade += 1
                            '-----------------------------
                            .No = Me.oListofSymbols(k).Symbols.Count + 1
                            '-----------------------------------------------
                            If .Prev = 0 AndAlso .IPO = 0 Then
                                .Chg = 0
                            ElseIf .Prev = 0 AndAlso .IPO <> 0 Then
                                .Chg = .Last - .IPO
                            End If
                        End With

                        Me.oListofSymbols(k).Symbols.Add(oTmpSymbol)
                        Me.oListofSymbols(k).dictSymbols.Add(oTmpSymbol.Symbol, oTmpSymbol)
                    End If

            End Select

            ' Runs once all four periods hold this message. It schedules a repaint through the
            ' delay timer instead of painting here, then sorts each list by the current measure
            ' and writes it into its grid.
            If k = Me.oListsOfGridList.oGrids.Count - 1 Then
                Me.RefreshPictureBox()
                '-------------------------------------------
                'Sort data
                For i As Integer = 0 To Me.oListsOfGridList.oGrids.Count - 1
                    ' Sorting reorders the list in place, so grid row order always follows the
                    ' latest measure.
                    Me.oListofSymbols(i).Symbols.Sort(AddressOf Sort)
                    '-------------------------------------------
                    'Add data into Grid
                    Call Me.AddDataToGrid(CByte(i))
                Next
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SortData ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Comparison for List.Sort by the current type's measure: larger first, zero after any
    ''' positive value, equal measures by symbol text ascending. X = 300 and Y = 100 give -1,
    ''' putting X first; X = 0 and Y = 5 give 1; two zeros compare as equal. A Nothing on either
    ''' side gives -1.
    ''' </summary>
    Private Function Sort(ByVal oSymbolX As clsSymbol, ByVal oSymbolY As clsSymbol) As Integer
        Try
            Dim dblX As Double = 0, dblY As Double = 0

            If Not oSymbolX Is Nothing AndAlso Not oSymbolY Is Nothing Then
                '-------------------------------------------
                'Select sort type
                Select Case m_MostActiveType
                    Case MostActType.Trade
                        dblX = oSymbolX.Trade
                        dblY = oSymbolY.Trade
                    Case MostActType.Value
                        dblX = oSymbolX.Value
                        dblY = oSymbolY.Value
                    Case MostActType.Volume
                        dblX = oSymbolX.Volume
                        dblY = oSymbolY.Volume
                End Select

                '-------------------------------------------
                'Sort data in array
                If dblY = 0 Then
                    If dblX = 0 Then
                        Return 0
                    ElseIf dblX > 0 Then
                        Return -1
                    Else
                        Return 1
                    End If
                ElseIf dblX = 0 AndAlso dblY > 0 Then
                    Return 1
                ElseIf dblX = 0 AndAlso dblY < 0 Then
                    Return -1
                End If
                ' Comparing Y with X, instead of X with Y, gives descending order.
                Dim iReturn As Integer = dblY.CompareTo(dblX)

                If iReturn <> 0 Then
                    Return iReturn
                Else
                    ' Tie-break by symbol text, so equal measures always come out in the same
                    ' order.
                    Return oSymbolX.Symbol.CompareTo(oSymbolY.Symbol)
                End If
            Else
                Return -1
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Function Sort ", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes list k into grid k from row 2 in list order, so it must follow the sort. It sets text
    ''' and colors only; the drawing waits for the next repaint. Color rules are the same as in
    ''' SetFontColor.
    ''' </summary>
    Private Sub AddDataToGrid(ByVal k As Byte)
        Try
            If k >= Me.oListsOfGridList.oGrids.Count Then Exit Sub

            Dim i As Integer = 2
            Dim iNewColor As System.Drawing.Color = New System.Drawing.Color
            Dim oComColor As System.Drawing.Color = New System.Drawing.Color
            Dim oGrid As clsGridList.clsGridList = Me.oListsOfGridList.oGrids(k)
            Dim dblValue As Double = 0
            Dim lngVolume As Long = 0

            For Each oTmpSymbol As clsSymbol In Me.oListofSymbols(k).Symbols
                If oTmpSymbol.Symbol <> "" Then
                    With oTmpSymbol
                        If .Last = 0 OrElse (.Prev = 0 AndAlso .IPO = 0) Then
                            iNewColor = Me.m_NoChgColor
                        ElseIf .Last = .Ceiling Then
                            iNewColor = Me.m_CeilingColor
                        ElseIf .Last = .Floor Then
                            iNewColor = Me.m_FloorColor
                        Else
                            iNewColor = GetCompareColor(0, .Chg)
                        End If

                        oGrid.ForeColorMatrix(i, 1) = iNewColor
                        oComColor = GetCompareColor(0, .Chg)
                        oGrid.ForeColorMatrix(i, 3) = oComColor
                        oGrid.TextUnderlineMatrix(i, 3) = True

                        oGrid.TextMatrix(i, 1) = .Symbol

                        ' No previous close and no IPO price means no change can be shown, so
                        ' column 3 reads N/A.
                        If oTmpSymbol.Prev = 0 AndAlso oTmpSymbol.IPO = 0 Then
                            oGrid.TextMatrix(i, 3) = "N/A"
                        Else
                            oGrid.TextMatrix(i, 3) = Format(.Chg, "#,##0.00")
                        End If

                        ' Column 2 follows the text of header cell (1, 2): the measure while
                        ' swapped, the last price while it reads Last.
                        If oGrid.TextMatrix(1, 2) <> "Last" Then
                            oGrid.TextUnderlineMatrix(i, 2) = False

                            Select Case Me.m_MostActiveType
                                Case MostActType.Trade
                                    oGrid.ForeColorMatrix(i, 2) = Me.m_ValueColor
                                    oGrid.TextMatrix(i, 2) = Format(.Trade, "#,##0")
                                Case MostActType.Value
                                    oGrid.ForeColorMatrix(i, 2) = Me.m_ValueColor
                                    dblValue = .Value * .BoardLot / 1000
                                    oGrid.TextMatrix(i, 2) = Format(dblValue, "#,##0.00")
                                Case MostActType.Volume
                                    oGrid.ForeColorMatrix(i, 2) = Me.m_VolumeColor
                                    If Not Me.m_DisplayVolume Then
                                        lngVolume = CLng(.Volume * .BoardLot)
                                        oGrid.TextMatrix(i, 2) = Format(lngVolume, "#,##0")
                                    Else
                                        oGrid.TextMatrix(i, 2) = Format(.Volume, "#,##0")
                                    End If
                            End Select
                        Else
                            oGrid.TextUnderlineMatrix(i, 2) = True
                            oGrid.ForeColorMatrix(i, 2) = iNewColor
                            oGrid.TextMatrix(i, 2) = Format(.Last, "#,##0.00")
                        End If
                    End With
                End If

                i = i + 1
                ' Stops once the row index passes the grid's Rows, so symbols beyond the visible
                ' rows stay in the list but are not shown.
                If i > oGrid.Rows Then Exit For
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub AddDataToGrid ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the up, down or no-change color by comparing InputValue with CompareValue; every
    ''' caller passes 0 and a change, so only the sign counts.
    ''' </summary>
    Private Function GetCompareColor(ByVal CompareValue As Double, ByVal InputValue As Double) As Color
        Dim iReturnColor As Color

        Try
            If InputValue > CompareValue Then
                iReturnColor = Me.m_UpColor
            ElseIf InputValue < CompareValue Then
                iReturnColor = Me.m_DownColor
            Else
                iReturnColor = Me.m_NoChgColor
            End If

            Return iReturnColor
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Function GetCompareColor ", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets one cell's fore color in grid k and redraws just that cell on a fresh Graphics,
    ''' skipping both when the color is already set, so a color change needs no full repaint.
    ''' </summary>
    Private Sub RefreshFontColor(ByVal Row As Byte, ByVal Col As Byte, ByVal Color As System.Drawing.Color, ByVal k As Byte)
        Dim oGrid As clsGridList.clsGridList = Nothing

        Try
            oGrid = Me.oListsOfGridList.oGrids(k)

            If oGrid.ForeColorMatrix(Row, Col) <> Color Then
                Call Me.GetDC()
                oGrid.ForeColorMatrix(Row, Col) = Color
                oGrid.DrawCell(Row, Col, Me.gDC)
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub RefreshFontColor ", ex.Message)
        Finally
            Color = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Background counterpart of RefreshFontColor: only a differing color triggers a new Graphics
    ''' and a single-cell redraw.
    ''' </summary>
    Private Sub RefreshBgColor(ByVal Row As Byte, ByVal Col As Byte, ByVal Color As System.Drawing.Color, ByVal k As Byte)
        Dim oGrid As clsGridList.clsGridList = Nothing

        Try
            oGrid = Me.oListsOfGridList.oGrids(k)

            If oGrid.BackColorMatrix(Row, Col) <> Color Then
                Call Me.GetDC()
                oGrid.BackColorMatrix(Row, Col) = Color
                oGrid.DrawCell(Row, Col, Me.gDC)
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub RefreshBgColor ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes row 1 of every data grid from the current type's name array with the header colors
    ''' and bold. Index 2 of every name array is Last, so this also returns column 2 to price view.
    ''' </summary>
    Private Sub SetHeadFormat()
        Dim oGrid As clsGridList.clsGridList = Nothing

        Try
            For i As Byte = 0 To Me.oListsOfGridList.oGrids.Count - 1
                oGrid = Me.oListsOfGridList.oGrids(i)

                For j As Byte = 1 To arrColNameVolume.Length - 1
                    Select Case Me.m_MostActiveType
                        Case MostActType.Trade
                            oGrid.TextMatrix(1, j) = arrColNameTrade(j)
                            oGrid.ForeColorMatrix(1, j) = Me.m_FontHeaderColor
                            oGrid.BackColorMatrix(1, j) = Me.m_HeaderBgColor
                            oGrid.FontBoldMatrix(1, j) = True
                        Case MostActType.Value
                            oGrid.TextMatrix(1, j) = arrColNameValue(j)
                            oGrid.ForeColorMatrix(1, j) = Me.m_FontHeaderColor
                            oGrid.BackColorMatrix(1, j) = Me.m_HeaderBgColor
                            oGrid.FontBoldMatrix(1, j) = True
                        Case MostActType.Volume
                            oGrid.TextMatrix(1, j) = arrColNameVolume(j)
                            oGrid.ForeColorMatrix(1, j) = Me.m_FontHeaderColor
                            oGrid.BackColorMatrix(1, j) = Me.m_HeaderBgColor
                            oGrid.FontBoldMatrix(1, j) = True
                    End Select
                Next
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetHeadTable ", ex.Message)
        Finally
            oGrid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Places each period box 5 pixels inside its head and its label 2 pixels right of the box and
    ''' 2 pixels lower. The boxes and labels of heads 1 to 3 copy the tops of head 0, so all heads
    ''' are taken to share one top. Must follow SetGridPosition and SetSizeControl, whose results it
    ''' reads.
    ''' </summary>
    Private Sub SetControlPosition()
        Try
            Me.tbSetTime1.Left = CInt(Me.oListsOfGridList.oHeads(0).LeftPos + 5)
            Me.tbSetTime1.Top = CInt(Me.oListsOfGridList.oHeads(0).TopPos)
            Me.lbMin1.Left = CInt(Me.oListsOfGridList.oHeads(0).LeftPos + 5 + Me.tbSetTime1.Width + 2)
            Me.lbMin1.Top = CInt(Me.oListsOfGridList.oHeads(0).TopPos + 2)

            Me.tbSetTime2.Left = CInt(Me.oListsOfGridList.oHeads(1).LeftPos + 5)
            Me.tbSetTime2.Top = Me.tbSetTime1.Top
            Me.lbMin2.Left = CInt(Me.oListsOfGridList.oHeads(1).LeftPos + 5 + Me.tbSetTime2.Width + 2)
            Me.lbMin2.Top = Me.lbMin1.Top

            Me.tbSetTime3.Left = CInt(Me.oListsOfGridList.oHeads(2).LeftPos + 5)
            Me.tbSetTime3.Top = Me.tbSetTime1.Top
            Me.lbMin3.Left = CInt(Me.oListsOfGridList.oHeads(2).LeftPos + 5 + Me.tbSetTime3.Width + 2)
            Me.lbMin3.Top = Me.lbMin1.Top

            Me.tbSetTime4.Left = CInt(Me.oListsOfGridList.oHeads(3).LeftPos + 5)
            Me.tbSetTime4.Top = Me.tbSetTime1.Top
            Me.lbMin4.Left = CInt(Me.oListsOfGridList.oHeads(3).LeftPos + 5 + Me.tbSetTime4.Width + 2)
            Me.lbMin4.Top = Me.lbMin1.Top
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetControlPosition ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sizes each period box to fit six digits in 9-point text of the current face, measured on
    ''' gDC, and to the head row height; gDC must already exist.
    ''' </summary>
    Private Sub SetSizeControl()
        Try
            Dim oFont As Font = New Font(Me.m_FontName, 9)

            Me.tbSetTime1.Width = CInt(Me.gDC.MeasureString("000000", oFont).Width)
            Me.tbSetTime2.Width = CInt(Me.gDC.MeasureString("000000", oFont).Width)
            Me.tbSetTime3.Width = CInt(Me.gDC.MeasureString("000000", oFont).Width)
            Me.tbSetTime4.Width = CInt(Me.gDC.MeasureString("000000", oFont).Width)

            Me.tbSetTime1.Height = CInt(Me.oListsOfGridList.oHeads(0).RowHeight)
            Me.tbSetTime2.Height = Me.tbSetTime1.Height
            Me.tbSetTime3.Height = Me.tbSetTime1.Height
            Me.tbSetTime4.Height = Me.tbSetTime1.Height
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetSizeControl ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Measures each sample in arrTextCol with the grid font to get the least widths of columns 1
    ''' to 3; needs gDC and SetArrTextColumn first.
    ''' </summary>
    Private Sub SetMinWidthColumn()
        Dim oSize As SizeF

        Dim oFont As Font = New Font(Me.m_FontName, Me.m_FontSize)
        Dim i As Integer = 0

        Try
            For i = 1 To arrColValue.Length - 1
                oSize = Me.gDC.MeasureString(arrTextCol(i), oFont)
                arrMinWidthCol(i) = Math.Round(oSize.Width)
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetMinWidthColumn ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets columns 1 to 3 of every head and grid to the type's percentage of the picture box
    ''' width, raised to the measured least width. In a 400-pixel box, column 3 at 5 percent is 20
    ''' pixels; if its sample measures 34 pixels, 34 is used.
    ''' </summary>
    Private Sub ReSizePictureBox()
        Dim iTmp As Double
        Dim oGrid As clsGridList.clsGridList = Nothing
        Dim oHead As clsGridList.clsGridList = Nothing

        Try
            For k As Byte = 0 To 3
                oHead = Me.oListsOfGridList.oHeads(k)
                oGrid = Me.oListsOfGridList.oGrids(k)
                For iCol As Byte = 1 To arrColValue.Length - 1
                    Select Case Me.m_MostActiveType
                        Case MostActType.Trade
                            iTmp = Math.Round(arrColTrade(iCol) * Me.PictureBox1.Width / 100)
                        Case MostActType.Value
                            iTmp = Math.Round(arrColValue(iCol) * Me.PictureBox1.Width / 100)
                        Case MostActType.Volume
                            iTmp = Math.Round(arrColVolume(iCol) * Me.PictureBox1.Width / 100)
                    End Select

                    If iTmp < arrMinWidthCol(iCol) Then
                        iTmp = arrMinWidthCol(iCol)
                    End If

                    ' Heads and grids get equal widths, so each head spans exactly the grid below
                    ' it.
                    oHead.ColumnWidth(iCol) = CLng(iTmp)
                    oGrid.ColumnWidth(iCol) = CLng(iTmp)
                Next
            Next
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ReSizePictureBox", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' After loading, sets new column widths, takes a new Graphics for the new window size, lays
    ''' out grids and boxes again and repaints.
    ''' </summary>
    Private Sub PictureBox1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Resize
        Try
            If Me.bLoaded Then
                Call Me.ReSizePictureBox()
                Call Me.GetDC()
                Call Me.SetGridPosition()
                Call Me.SetControlPosition()
                Me.PictureBox1.Refresh()
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub PictureBox1_Resize", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts a period only if it is numeric, has no dot and is above 0. SetValue is ByRef and
    ''' callers pass a PeriodValue property, so VB copies the property in and, after return, writes
    ''' the result back through its setter: an accepted 15 sets the period to 15, which clears the
    ''' column and restarts its countdown. Rejected text such as 0, 2.5 or empty restores the box to
    ''' the old value and gives it focus.
    ''' </summary>
    Private Sub ChkValueChange(ByVal Text As String, ByRef TextBox As TextBox, ByRef SetValue As String)
        Try
            If IsNumeric(Text) AndAlso Not CheckDot(Text) Then

                If CDbl(Text) > 0 Then
                    TextBox.Text = Text
                    SetValue = Text
                Else
                    ' Writing the old value back fires TextChanged again with valid text, which
                    ' passes through without change.
                    TextBox.Text = SetValue
                    TextBox.Focus()
                End If
            Else
                TextBox.Text = SetValue
                TextBox.Focus()
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub ChkValueChange ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' InStr gives the position of the dot, or 0 when there is none.
    ''' </summary>
    Private Function CheckDot(ByVal Val As String) As Boolean
        Try
            If InStr(Val, ".", CompareMethod.Binary) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Function CheckDot ", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Enter runs the same check that TextChanged already ran for box 1, so a valid value is
    ''' written back unchanged.
    ''' </summary>
    Private Sub tbSetTime1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbSetTime1.KeyDown
        Try
            If Me.bLoaded AndAlso e.KeyCode = Keys.Enter Then
                ChkValueChange(Me.tbSetTime1.Text, Me.tbSetTime1, Me.PeriodValue1)
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbSetTime1_KeyDown ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as box 1, for period 2.
    ''' </summary>
    Private Sub tbSetTime2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbSetTime2.KeyDown
        Try
            If Me.bLoaded AndAlso e.KeyCode = Keys.Enter Then
                ChkValueChange(Me.tbSetTime2.Text, Me.tbSetTime2, Me.PeriodValue2)
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbSetTime2_KeyDown ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as box 1, for period 3.
    ''' </summary>
    Private Sub tbSetTime3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbSetTime3.KeyDown
        Try
            If Me.bLoaded AndAlso e.KeyCode = Keys.Enter Then
                ChkValueChange(Me.tbSetTime3.Text, Me.tbSetTime3, Me.PeriodValue3)
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbSetTime3_KeyDown ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as box 1, for period 4.
    ''' </summary>
    Private Sub tbSetTime4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbSetTime4.KeyDown
        Try
            If Me.bLoaded AndAlso e.KeyCode = Keys.Enter Then
                ChkValueChange(Me.tbSetTime4.Text, Me.tbSetTime4, Me.PeriodValue4)
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbSetTime4_KeyDown ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Label writer that SetTime1 to SetTime4 run on the UI thread through Invoke.
    ''' </summary>
    Public Delegate Sub SetTimeHandler(ByVal lblLabel As Label, ByVal strRet As String)
    Private Sub SetTimeProcess(ByVal lblLabel As Label, ByVal strRet As String)
        Try
            lblLabel.Text = "Min(s) - " & strRet & " Min(s)"
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetTimeProcess ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns minutes into HH:MM:00: whole hours come from the integer part of minutes / 60, and the
    ''' remainder becomes minutes. 90 gives 1.5 hours, so 01:30:00; 61 gives 01:01:00; 120 gives
    ''' 02:00:00. An error returns 00:00:00.
    ''' </summary>
    Private Function CalculateMinute(ByVal intMinute As Integer) As String
        Dim strTime As String = "00:00:00"

        Try
            Dim DblHour As Double = (intMinute * 60 / 60 / 60)
            Dim i As String

            ' A decimal point means hours and minutes are both needed; a whole number means whole
            ' hours.
            If InStr(CStr(DblHour), ".", CompareMethod.Text) > 0 Then
                Dim strMinute As String
                Dim h As Double = CDbl(CStr(DblHour).Split("."c)(0))
                strMinute = CStr(intMinute - (h * 60))
                i = CStr(CInt(h))

                If i.Length < 2 Then
                    i = "0" & i
                End If

                If strMinute.Length < 2 Then
                    strMinute = "0" & strMinute
                End If

                strTime = i & ":" & strMinute & ":" & "00"
            Else
                i = CStr(CInt(DblHour))
                If i.Length < 2 Then
                    i = "0" & i
                End If
                strTime = i & ":" & "00" & ":" & "00"
            End If
        Catch ex As Exception

        End Try
        Return strTime
    End Function

    ''' <summary>
    ''' Reloads period 1's countdown from PeriodValue1 with the same rule as SetTime. With bAction
    ''' False, as the timer calls it at zero, the label is left alone because the next tick shows
    ''' the new value; with True the label is updated at once through Invoke.
    ''' </summary>
    Private Sub SetTime1(Optional ByVal bAction As Boolean = True)
        Try
            Dim i As String = "00"

            If PeriodValue1 > 59 Then
                Me.strTime1 = CalculateMinute(CInt(PeriodValue1))
            Else
                i = CStr(PeriodValue1)
                If i.Length < 2 Then
                    i = "0" & i
                End If

                Me.strTime1 = "00" & ":" & i & ":" & "00"
            End If

            If bAction AndAlso bLoaded Then
                Me.Invoke(New SetTimeHandler(AddressOf SetTimeProcess), Me.lbMin1, CheckFormatTime(Me.strTime1))
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetTime1 ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as SetTime1, for period 2 and label 2.
    ''' </summary>
    Private Sub SetTime2(Optional ByVal bAction As Boolean = True)
        Try
            Dim j As String = "00"

            If PeriodValue2 > 59 Then
                Me.strTime2 = CalculateMinute(CInt(PeriodValue2))
            Else
                j = CStr(PeriodValue2)
                If j.Length < 2 Then
                    j = "0" & j
                End If

                Me.strTime2 = "00" & ":" & j & ":" & "00"
            End If

            If bAction AndAlso bLoaded Then
                Me.Invoke(New SetTimeHandler(AddressOf SetTimeProcess), Me.lbMin2, CheckFormatTime(Me.strTime2))
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetTime2 ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as SetTime1, for period 3 and label 3.
    ''' </summary>
    Private Sub SetTime3(Optional ByVal bAction As Boolean = True)
        Try
            Dim a As String = "00"

            If PeriodValue3 > 59 Then
                Me.strTime3 = CalculateMinute(CInt(PeriodValue3))
            Else
                a = CStr(PeriodValue3)
                If a.Length < 2 Then
                    a = "0" & a
                End If

                Me.strTime3 = "00" & ":" & a & ":" & "00"
            End If

            If bAction AndAlso bLoaded Then
                Me.Invoke(New SetTimeHandler(AddressOf SetTimeProcess), Me.lbMin3, CheckFormatTime(Me.strTime3))
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetTime3 ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as SetTime1, for period 4 and label 4.
    ''' </summary>
    Private Sub SetTime4(Optional ByVal bAction As Boolean = True)
        Try
            Dim b As String = "00"

            If PeriodValue4 > 59 Then
                Me.strTime4 = CalculateMinute(CInt(PeriodValue4))
            Else
                b = CStr(PeriodValue4)
                If b.Length < 2 Then
                    b = "0" & b
                End If

                Me.strTime4 = "00" & ":" & b & ":" & "00"
            End If

            If bAction AndAlso bLoaded Then
                Me.Invoke(New SetTimeHandler(AddressOf SetTimeProcess), Me.lbMin4, CheckFormatTime(Me.strTime4))
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub SetTime4 ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Countdown clock. LoadControl sets it to 1000 ms and SetTime starts it. No
    ''' SynchronizingObject is set here, so Elapsed runs on a pool thread, and label and repaint
    ''' work goes through Invoke.
    ''' </summary>
    Private WithEvents tmTimer As System.Timers.Timer = New System.Timers.Timer

    Public Delegate Sub RefreshTextMinuteHandler(ByVal lblLabel As Label, ByVal strRet As String)
    ''' <summary>
    ''' Label writer run on the UI thread by the countdown tick.
    ''' </summary>
    Private Sub RefreshTextMinuteProcess(ByVal lblLabel As Label, ByVal strRet As String)
        Try
            lblLabel.Text = "Min(s) - " & strRet & " Min(s)"
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub RefreshTextMinuteProcess ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each tick does the same for every period: a countdown reading 00:00:00 clears its column,
    ''' the label shows the current countdown, and then the countdown is reloaded from the period at
    ''' zero or lowered by one second otherwise. A 2-minute period shows 00:02:00 down to 00:00:00
    ''' over 121 ticks, clears on the last one, then starts again at 00:02:00. Each period has its
    ''' own Try, so an error in one does not stop the others.
    ''' </summary>
    Private Sub tmTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmTimer.Elapsed
        Try
            Dim strRet As String
            Dim timeHour As DateTime

            Try
                strRet = Me.strTime1

                If strRet.Trim.ToUpper = "00:00:00" Then
                    ' Runs on this timer thread; ClearDataAtCol takes the list lock and sends its
                    ' repaint through Invoke.
                    Call Me.ClearDataAtCol(0)
                End If

                ' Invoke blocks until the label is written on the UI thread.
                Me.Invoke(New RefreshTextMinuteHandler(AddressOf RefreshTextMinuteProcess), Me.lbMin1, strRet)

                If Me.strTime1.Trim.ToUpper = "00:00:00" Then
                    ' At zero the countdown restarts from the period without touching the label.
                    Call Me.SetTime1(False)
                Else
                    timeHour = Now
                    ' The countdown is parsed as a time of today and one second is taken off, so
                    ' 00:02:00 becomes 00:01:59 and 01:00:00 becomes 00:59:59; CheckFormatTime
                    ' then keeps two digits per part.
                    timeHour = CDate(timeHour.ToString("yyyy-MM-dd", oGlobalCulture) & " " & Me.strTime1)
                    timeHour = timeHour.AddSeconds(-1)
                    strRet = timeHour.ToString("HH:mm:ss", oGlobalCulture)
                    Me.strTime1 = Me.CheckFormatTime(strRet)
                End If
            Catch ex As Exception

            End Try

            Try
                strRet = Me.strTime2

                If strRet.Trim.ToUpper = "00:00:00" Then
                    ' Same steps as period 1, for grid 1 and label 2.
                    Call Me.ClearDataAtCol(1)
                End If
                Me.Invoke(New RefreshTextMinuteHandler(AddressOf RefreshTextMinuteProcess), Me.lbMin2, strRet)

                If Me.strTime2.Trim.ToUpper = "00:00:00" Then
                    Call Me.SetTime2(False)
                Else
                    timeHour = Now
                    timeHour = CDate(timeHour.ToString("yyyy-MM-dd", oGlobalCulture) & " " & Me.strTime2)
                    timeHour = timeHour.AddSeconds(-1)
                    strRet = timeHour.ToString("HH:mm:ss", oGlobalCulture)
                    Me.strTime2 = Me.CheckFormatTime(strRet)
                End If
            Catch ex As Exception

            End Try

            Try
                strRet = Me.strTime3

                If strRet.Trim.ToUpper = "00:00:00" Then
                    ' Same steps as period 1, for grid 2 and label 3.
                    Call Me.ClearDataAtCol(2)
                End If
                Me.Invoke(New RefreshTextMinuteHandler(AddressOf RefreshTextMinuteProcess), Me.lbMin3, strRet)

                If Me.strTime3.Trim.ToUpper = "00:00:00" Then
                    Call Me.SetTime3(False)
                Else
                    timeHour = Now
                    timeHour = CDate(timeHour.ToString("yyyy-MM-dd", oGlobalCulture) & " " & Me.strTime3)
                    timeHour = timeHour.AddSeconds(-1)
                    strRet = timeHour.ToString("HH:mm:ss", oGlobalCulture)
                    Me.strTime3 = Me.CheckFormatTime(strRet)
                End If
            Catch ex As Exception

            End Try

            Try
                strRet = Me.strTime4

                If strRet.Trim.ToUpper = "00:00:00" Then
                    ' Same steps as period 1, for grid 3 and label 4.
                    Call Me.ClearDataAtCol(3)
                End If
                Me.Invoke(New RefreshTextMinuteHandler(AddressOf RefreshTextMinuteProcess), Me.lbMin4, strRet)

                If Me.strTime4.Trim.ToUpper = "00:00:00" Then
                    Call Me.SetTime4(False)
                Else
                    timeHour = Now
                    timeHour = CDate(timeHour.ToString("yyyy-MM-dd", oGlobalCulture) & " " & Me.strTime4)
                    timeHour = timeHour.AddSeconds(-1)
                    strRet = timeHour.ToString("HH:mm:ss", oGlobalCulture)
                    Me.strTime4 = Me.CheckFormatTime(strRet)
                End If
            Catch ex As Exception

            End Try
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tmTimer_Elapsed ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes the hover state, but only while ToolTip1.Active is True, which the MouseOver handler
    ''' sets on entering a link cell. The column 2 header gets back its sort or header background
    ''' and is redrawn at once, and the cursor resets. MouseLeaveColumn is raised on every leave.
    ''' </summary>
    Private Sub oGridList1_MouseLeave(ByVal Row As Long, ByVal Col As Long) Handles oGridList1.MouseLeave
        Try
            RaiseEvent MouseLeaveColumn(False)

            If Me.ToolTip1.Active = True Then
                Dim oGrid As clsGridList.clsGridList = Me.oListsOfGridList.oGrids(0)

                If Row = 1 AndAlso Col = 2 Then

                    If Me.m_ToolTip Then
                        Me.ToolTip1.Active = False
                        Me.ToolTip1.SetToolTip(Me.PictureBox1, "")
                    End If

                    Dim iColor As Color

                    ' The restored color follows the swap state, so a swapped header gets the sort
                    ' background back.
                    If oGrid.TextMatrix(1, 2) <> "Last" Then
                        iColor = Me.m_SortHeaderBgColor
                    Else
                        iColor = Me.m_HeaderBgColor
                    End If

                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default

                    Call Me.GetDC()
                    oGrid.BackColorMatrix(Row, Col) = iColor
                    oGrid.DrawCell(CInt(Row), CInt(Col), Me.gDC)
                ElseIf Row > 1 AndAlso Col = 3 AndAlso oGrid.TextMatrix(Row, 3) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                    Me.ToolTip1.Active = False
                ElseIf Row > 1 AndAlso Col = 2 AndAlso oGrid.TextMatrix(1, 2) = "Last" AndAlso oGrid.TextMatrix(Row, 2) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                    Me.ToolTip1.Active = False
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub oGridList1_MouseLeave ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reports the header text under the mouse through MouseOverColumn (empty off row 1) and sets
    ''' the cursor. On the first entry into a link cell, while ToolTip1 is not yet active, it shows
    ''' the tooltip and the hand cursor. The column 2 header is highlighted with the link color and
    ''' drawn at once, and its tooltip names the view a click would swap to.
    ''' </summary>
    Private Sub oGridList1_MouseOver(ByVal Row As Long, ByVal Col As Long, ByVal x As Single, ByVal y As Single) Handles oGridList1.MouseOver
        Try
            Dim oGrid As clsGridList.clsGridList = Me.oListsOfGridList.oGrids(0)
            Dim strMsg As String

            If Row <> 0 AndAlso Col <> 0 AndAlso Row = 1 Then
                If oGrid.TextMatrix(Row, Col) <> "" Then
                    RaiseEvent MouseOverColumn(oGrid.TextMatrix(Row, Col))
                Else
                    RaiseEvent MouseOverColumn("")
                End If
            Else
                RaiseEvent MouseOverColumn("")
            End If

            If Col = 1 Then
                Me.PictureBox.Cursor = Cursors.Default
            ElseIf Col = 3 AndAlso Row > 1 AndAlso oGrid.TextMatrix(Row, 1) <> "" Then
                Me.PictureBox.Cursor = Cursors.Hand
            End If

            ' ToolTip1.Active doubles as the hover state: it is set here on entering a link cell,
            ' then checked and reset by MouseLeave.
            If Me.ToolTip1.Active = False Then
                strMsg = ""
                Dim bToolTip As Boolean

                If Row = 1 AndAlso Col = 2 Then

                    ' With ToolTip off the header is still highlighted, but ToolTip1 stays
                    ' inactive, so MouseLeave does not run its restore.
                    If Me.m_ToolTip Then
                        bToolTip = True

                        ' Reading Last means a click would show the measure, so the tooltip names
                        ' the measure.
                        If oGrid.TextMatrix(Row, Col) = "Last" Then
                            Select Case Me.m_MostActiveType
                                Case MostActType.Trade
                                    strMsg = "Swap to view Trade."
                                Case MostActType.Value
                                    strMsg = "Swap to view ExcVal."
                                Case MostActType.Volume
                                    strMsg = "Swap to view ExcVol."
                            End Select
                        Else
                            strMsg = "Swap to view Last."
                        End If
                    End If

                    If bToolTip Then
                        Me.ToolTip1.SetToolTip(Me.PictureBox1, strMsg)
                        Me.ToolTip1.Active = True
                    End If

                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand

                    Call Me.GetDC()
                    oGrid.BackColorMatrix(Row, Col) = Me.m_BgLinkColor
                    oGrid.DrawCell(CInt(Row), CInt(Col), Me.gDC)
                ElseIf Row > 1 AndAlso Col = 3 AndAlso oGrid.TextMatrix(Row, 3) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
                    Me.ToolTip1.Active = True
                ElseIf Row > 1 AndAlso Col = 2 AndAlso oGrid.TextMatrix(1, 2) = "Last" AndAlso oGrid.TextMatrix(Row, 2) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
                    Me.ToolTip1.Active = True
                Else
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub oGridList1_MouseOver ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same rules as the grid 0 leave handler, for oGrids(1).
    ''' </summary>
    Private Sub oGridList2_MouseLeave(ByVal Row As Long, ByVal Col As Long) Handles oGridList2.MouseLeave
        Try
            RaiseEvent MouseLeaveColumn(False)

            If Me.ToolTip1.Active = True Then
                Dim oGrid As clsGridList.clsGridList = Me.oListsOfGridList.oGrids(1)

                If Row = 1 AndAlso Col = 2 Then

                    If Me.m_ToolTip Then
                        Me.ToolTip1.Active = False
                        Me.ToolTip1.SetToolTip(Me.PictureBox1, "")
                    End If

                    Dim iColor As Color

                    If oGrid.TextMatrix(1, 2) <> "Last" Then
                        iColor = Me.m_SortHeaderBgColor
                    Else
                        iColor = Me.m_HeaderBgColor
                    End If

                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default

                    Call Me.GetDC()
                    oGrid.BackColorMatrix(Row, Col) = iColor
                    oGrid.DrawCell(CInt(Row), CInt(Col), Me.gDC)
                ElseIf Row > 1 AndAlso Col = 3 AndAlso oGrid.TextMatrix(Row, 3) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                    Me.ToolTip1.Active = False
                ElseIf Row > 1 AndAlso Col = 2 AndAlso oGrid.TextMatrix(1, 2) = "Last" AndAlso oGrid.TextMatrix(Row, 2) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                    Me.ToolTip1.Active = False
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub oGridList2_MouseLeave ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same rules as the grid 0 hover handler, for oGrids(1).
    ''' </summary>
    Private Sub oGridList2_MouseOver(ByVal Row As Long, ByVal Col As Long, ByVal x As Single, ByVal y As Single) Handles oGridList2.MouseOver
        Try
            Dim oGrid As clsGridList.clsGridList = Me.oListsOfGridList.oGrids(1)
            Dim strMsg As String

            If Row <> 0 AndAlso Col <> 0 AndAlso Row = 1 Then
                If oGrid.TextMatrix(Row, Col) <> "" Then
                    RaiseEvent MouseOverColumn(oGrid.TextMatrix(Row, Col))
                Else
                    RaiseEvent MouseOverColumn("")
                End If
            Else
                RaiseEvent MouseOverColumn("")
            End If

            If Col = 1 Then
                Me.PictureBox.Cursor = Cursors.Default
            ElseIf Col = 3 AndAlso Row > 1 AndAlso oGrid.TextMatrix(Row, 1) <> "" Then
                Me.PictureBox.Cursor = Cursors.Hand
            End If

            If Me.ToolTip1.Active = False Then
                strMsg = ""
                Dim bToolTip As Boolean

                If Row = 1 AndAlso Col = 2 Then

                    If Me.m_ToolTip Then
                        bToolTip = True

                        If oGrid.TextMatrix(Row, Col) = "Last" Then
                            Select Case Me.m_MostActiveType
                                Case MostActType.Trade
                                    strMsg = "Swap to view Trade."
                                Case MostActType.Value
                                    strMsg = "Swap to view ExcVal."
                                Case MostActType.Volume
                                    strMsg = "Swap to view ExcVol."
                            End Select
                        Else
                            strMsg = "Swap to view Last."
                        End If
                    End If

                    If bToolTip Then
                        Me.ToolTip1.SetToolTip(Me.PictureBox1, strMsg)
                        Me.ToolTip1.Active = True
                    End If

                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand

                    Call Me.GetDC()
                    oGrid.BackColorMatrix(Row, Col) = Me.m_BgLinkColor
                    oGrid.DrawCell(CInt(Row), CInt(Col), Me.gDC)
                ElseIf Row > 1 AndAlso Col = 3 AndAlso oGrid.TextMatrix(Row, 3) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
                    Me.ToolTip1.Active = True
                ElseIf Row > 1 AndAlso Col = 2 AndAlso oGrid.TextMatrix(1, 2) = "Last" AndAlso oGrid.TextMatrix(Row, 2) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
                    Me.ToolTip1.Active = True
                Else
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub oGridList2_MouseOver ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same rules as the grid 0 leave handler, for oGrids(2).
    ''' </summary>
    Private Sub oGridList3_MouseLeave(ByVal Row As Long, ByVal Col As Long) Handles oGridList3.MouseLeave
        Try
            RaiseEvent MouseLeaveColumn(False)

            If Me.ToolTip1.Active = True Then
                Dim oGrid As clsGridList.clsGridList = Me.oListsOfGridList.oGrids(2)

                If Row = 1 AndAlso Col = 2 Then

                    If Me.m_ToolTip Then
                        Me.ToolTip1.Active = False
                        Me.ToolTip1.SetToolTip(Me.PictureBox1, "")
                    End If

                    Dim iColor As Color

                    If oGrid.TextMatrix(1, 2) <> "Last" Then
                        iColor = Me.m_SortHeaderBgColor
                    Else
                        iColor = Me.m_HeaderBgColor
                    End If

                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default

                    Call Me.GetDC()
                    oGrid.BackColorMatrix(Row, Col) = iColor
                    oGrid.DrawCell(CInt(Row), CInt(Col), Me.gDC)
                ElseIf Row > 1 AndAlso Col = 3 AndAlso oGrid.TextMatrix(Row, 3) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                    Me.ToolTip1.Active = False
                ElseIf Row > 1 AndAlso Col = 2 AndAlso oGrid.TextMatrix(1, 2) = "Last" AndAlso oGrid.TextMatrix(Row, 2) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                    Me.ToolTip1.Active = False
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub oGridList3_MouseLeave ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same rules as the grid 0 hover handler, for oGrids(2).
    ''' </summary>
    Private Sub oGridList3_MouseOver(ByVal Row As Long, ByVal Col As Long, ByVal x As Single, ByVal y As Single) Handles oGridList3.MouseOver
        Try
            Dim oGrid As clsGridList.clsGridList = Me.oListsOfGridList.oGrids(2)
            Dim strMsg As String

            If Row <> 0 AndAlso Col <> 0 AndAlso Row = 1 Then
                If oGrid.TextMatrix(Row, Col) <> "" Then
                    RaiseEvent MouseOverColumn(oGrid.TextMatrix(Row, Col))
                Else
                    RaiseEvent MouseOverColumn("")
                End If
            Else
                RaiseEvent MouseOverColumn("")
            End If

            If Col = 1 Then
                Me.PictureBox.Cursor = Cursors.Default
            ElseIf Col = 3 AndAlso Row > 1 AndAlso oGrid.TextMatrix(Row, 1) <> "" Then
                Me.PictureBox.Cursor = Cursors.Hand
            End If

            If Me.ToolTip1.Active = False Then
                strMsg = ""
                Dim bToolTip As Boolean

                If Row = 1 AndAlso Col = 2 Then

                    If Me.m_ToolTip Then
                        bToolTip = True

                        If oGrid.TextMatrix(Row, Col) = "Last" Then
                            Select Case Me.m_MostActiveType
                                Case MostActType.Trade
                                    strMsg = "Swap to view Trade."
                                Case MostActType.Value
                                    strMsg = "Swap to view ExcVal."
                                Case MostActType.Volume
                                    strMsg = "Swap to view ExcVol."
                            End Select
                        Else
                            strMsg = "Swap to view Last."
                        End If
                    End If

                    If bToolTip Then
                        Me.ToolTip1.SetToolTip(Me.PictureBox1, strMsg)
                        Me.ToolTip1.Active = True
                    End If

                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand

                    Call Me.GetDC()
                    oGrid.BackColorMatrix(Row, Col) = Me.m_BgLinkColor
                    oGrid.DrawCell(CInt(Row), CInt(Col), Me.gDC)
                ElseIf Row > 1 AndAlso Col = 3 AndAlso oGrid.TextMatrix(Row, 3) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
                    Me.ToolTip1.Active = True
                ElseIf Row > 1 AndAlso Col = 2 AndAlso oGrid.TextMatrix(1, 2) = "Last" AndAlso oGrid.TextMatrix(Row, 2) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
                    Me.ToolTip1.Active = True
                Else
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub oGridList3_MouseOver ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same rules as the grid 0 leave handler, for oGrids(3).
    ''' </summary>
    Private Sub oGridList4_MouseLeave(ByVal Row As Long, ByVal Col As Long) Handles oGridList4.MouseLeave
        Try
            RaiseEvent MouseLeaveColumn(False)

            If Me.ToolTip1.Active = True Then
                Dim oGrid As clsGridList.clsGridList = Me.oListsOfGridList.oGrids(3)

                If Row = 1 AndAlso Col = 2 Then

                    If Me.m_ToolTip Then
                        Me.ToolTip1.Active = False
                        Me.ToolTip1.SetToolTip(Me.PictureBox1, "")
                    End If

                    Dim iColor As Color

                    If oGrid.TextMatrix(1, 2) <> "Last" Then
                        iColor = Me.m_SortHeaderBgColor
                    Else
                        iColor = Me.m_HeaderBgColor
                    End If

                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default

                    Call Me.GetDC()
                    oGrid.BackColorMatrix(Row, Col) = iColor
                    oGrid.DrawCell(CInt(Row), CInt(Col), Me.gDC)
                ElseIf Row > 1 AndAlso Col = 3 AndAlso oGrid.TextMatrix(Row, 3) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                    Me.ToolTip1.Active = False
                ElseIf Row > 1 AndAlso Col = 2 AndAlso oGrid.TextMatrix(1, 2) = "Last" AndAlso oGrid.TextMatrix(Row, 2) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                    Me.ToolTip1.Active = False
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub oGridList4_MouseLeave ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same rules as the grid 0 hover handler, for oGrids(3).
    ''' </summary>
    Private Sub oGridList4_MouseOver(ByVal Row As Long, ByVal Col As Long, ByVal x As Single, ByVal y As Single) Handles oGridList4.MouseOver
        Try
            Dim oGrid As clsGridList.clsGridList = Me.oListsOfGridList.oGrids(3)
            Dim strMsg As String

            If Row <> 0 AndAlso Col <> 0 AndAlso Row = 1 Then
                If oGrid.TextMatrix(Row, Col) <> "" Then
                    RaiseEvent MouseOverColumn(oGrid.TextMatrix(Row, Col))
                Else
                    RaiseEvent MouseOverColumn("")
                End If
            Else
                RaiseEvent MouseOverColumn("")
            End If

            If Col = 1 Then
                Me.PictureBox.Cursor = Cursors.Default
            ElseIf Col = 3 AndAlso Row > 1 AndAlso oGrid.TextMatrix(Row, 1) <> "" Then
                Me.PictureBox.Cursor = Cursors.Hand
            End If

            If Me.ToolTip1.Active = False Then
                strMsg = ""
                Dim bToolTip As Boolean

                If Row = 1 AndAlso Col = 2 Then

                    If Me.m_ToolTip Then
                        bToolTip = True

                        If oGrid.TextMatrix(Row, Col) = "Last" Then
                            Select Case Me.m_MostActiveType
                                Case MostActType.Trade
                                    strMsg = "Swap to view Trade."
                                Case MostActType.Value
                                    strMsg = "Swap to view ExcVal."
                                Case MostActType.Volume
                                    strMsg = "Swap to view ExcVol."
                            End Select
                        Else
                            strMsg = "Swap to view Last."
                        End If
                    End If

                    If bToolTip Then
                        Me.ToolTip1.SetToolTip(Me.PictureBox1, strMsg)
                        Me.ToolTip1.Active = True
                    End If

                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand

                    Call Me.GetDC()
                    oGrid.BackColorMatrix(Row, Col) = Me.m_BgLinkColor
                    oGrid.DrawCell(CInt(Row), CInt(Col), Me.gDC)
                ElseIf Row > 1 AndAlso Col = 3 AndAlso oGrid.TextMatrix(Row, 3) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
                    Me.ToolTip1.Active = True
                ElseIf Row > 1 AndAlso Col = 2 AndAlso oGrid.TextMatrix(1, 2) = "Last" AndAlso oGrid.TextMatrix(Row, 2) <> "" Then
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
                    Me.ToolTip1.Active = True
                Else
                    Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
                End If
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub oGridList4_MouseOver ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by all four period boxes: digits, Backspace and Enter pass, and every other key, the
    ''' dot included, is swallowed by setting Handled. Pasted text still reaches ChkValueChange,
    ''' which checks it again.
    ''' </summary>
    Private Sub tbSetTime1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbSetTime1.KeyPress, _
         tbSetTime2.KeyPress, tbSetTime3.KeyPress, tbSetTime4.KeyPress
        Try
            Dim strKeyChar() As Char = New Char() {"0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, Convert.ToChar(Keys.Back), Convert.ToChar(Keys.Enter)}
            Dim intKeyIndex As Integer = Array.IndexOf(strKeyChar, e.KeyChar)

            If intKeyIndex <> -1 Then
                If CStr(e.KeyChar) <> "." OrElse InStr(CType(sender, TextBox).Text, ".", CompareMethod.Binary) <= 0 Then
                    Return
                End If
            End If
            e.Handled = True
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbSetTime1_KeyPress ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Any click on a period box or countdown label raises Actived; box 1 uses MouseDown, the
    ''' others MouseClick.
    ''' </summary>
    Private Sub tbSetTime1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbSetTime1.MouseDown, _
         tbSetTime2.MouseClick, tbSetTime3.MouseClick, tbSetTime4.MouseClick, _
         lbMin1.MouseClick, lbMin2.MouseClick, lbMin3.MouseClick, lbMin4.MouseClick
        RaiseEvent Actived()
    End Sub

    ''' <summary>
    ''' Chooses the period by the box's Tag, 1 to 4; any other tag does nothing. Each keystroke is
    ''' checked at once, so while typing 15 the period first becomes 1 and then 15, and each step
    ''' clears the column and restarts its countdown.
    ''' </summary>
    Private Sub tbSetTime_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbSetTime1.TextChanged, _
         tbSetTime2.TextChanged, tbSetTime3.TextChanged, tbSetTime4.TextChanged
        Try
            Select Case CType(sender, TextBox).Tag
                Case 1
                    ChkValueChange(CType(sender, TextBox).Text, CType(sender, TextBox), Me.PeriodValue1)
                Case 2
                    ChkValueChange(CType(sender, TextBox).Text, CType(sender, TextBox), Me.PeriodValue2)
                Case 3
                    ChkValueChange(CType(sender, TextBox).Text, CType(sender, TextBox), Me.PeriodValue3)
                Case 4
                    ChkValueChange(CType(sender, TextBox).Text, CType(sender, TextBox), Me.PeriodValue4)
            End Select
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tbSetTime_TextChanged ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stops first, so each Start gives one repaint. The repaint is skipped while the control has
    ''' no window handle, since Invoke needs one.
    ''' </summary>
    Private Sub tmRefreshPictureBox_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmRefreshPictureBox.Elapsed
        Try
            Me.tmRefreshPictureBox.Stop()

            If Me.IsHandleCreated Then
                Me.Invoke(New RefreshPictureBoxHandler(AddressOf RefreshPictureBoxProcess))
            End If
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub tmRefreshPictureBox_Elapsed ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Callable from DataIn's thread; the repaint is left to the timer rather than done here.
    ''' </summary>
    Private Sub RefreshPictureBox()
        Try
            Me.tmRefreshPictureBox.Start()
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub RefreshPictureBox ", ex.Message)
        End Try
    End Sub

    Private Delegate Sub RefreshPictureBoxHandler()
    ''' <summary>
    ''' Runs on the UI thread through Invoke from the delay timer.
    ''' </summary>
    Private Sub RefreshPictureBoxProcess()
        Try
            Me.PictureBox1.Refresh()
        Catch ex As Exception
            RaiseEvent SendErrorMsg("Sub RefreshPictureBoxProcess ", ex.Message)
        End Try
    End Sub
End Class
