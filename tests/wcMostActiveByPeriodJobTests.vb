''' <summary>
''' One test for each job of the control, run through the control as a host joins it.
''' </summary>
Public Class wcMostActiveByPeriodJobTests
    <Fact>
    Public Sub Job01_LoadControl_DrawsFourTablesWithPeriodsCaptionsAndEmptyRows()
        Using oHost As clsHost = New clsHost
            For k As Integer = 0 To 3
                Assert.Equal(CStr(k + 1), oHost.Child("tbSetTime" & (k + 1)).Text)
                ' Table k counts down k+1 minutes, so the second label reads "Min(s) - 00:02:00
                ' Min(s)".
                Assert.Equal("Min(s) - 00:0" & (k + 1) & ":00 Min(s)", oHost.Child("lbMin" & (k + 1)).Text)
                ' Six rows are the host's five plus the caption row 1, which is why symbols start
                ' at row 2.
                Assert.Equal(6, oHost.Grid(k).Rows)
                Assert.Equal("Symbol,Last,Chg", String.Join(",", oHost.Grid(k).TextMatrix(1, 1), oHost.Grid(k).TextMatrix(1, 2), oHost.Grid(k).TextMatrix(1, 3)))
                Assert.Equal("", oHost.Column(k, 1))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Job02_DataIn_FillsAllFourTablesRankedByTheMeasure()
        Using oHost As clsHost = New clsHost
            ' AAA's second deal updates its row to 11.00 and 1.00 instead of adding a row, and AAA
            ' ranks above BBB in every table under the default Value measure.
            oHost.Feed(clsHost.LE("AAA", 10, dblChg:=0.5, dblVolume:=100), clsHost.LE("BBB", 20, dblChg:=-1, dblVolume:=100), clsHost.LE("AAA", 11, dblChg:=1, dblVolume:=200))

            For k As Integer = 0 To 3
                Assert.Equal("AAA,BBB", oHost.Column(k, 1))
                Assert.Equal("11.00,20.00", oHost.Column(k, 2))
                Assert.Equal("1.00,-1.00", oHost.Column(k, 3))
                ' Lime is the host's UpColor, chosen for AAA's positive change.
                Assert.Equal(Color.Lime, oHost.Grid(k).ForeColorMatrix(2, 1))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Job03_MostActiveType_RaisesItemChangeAndStartsAgainWithNewCaptions()
        Using oHost As clsHost = New clsHost
            oHost.Feed(clsHost.LE("AAA", 10))
            ' A mouse down on caption cell (1, 2) swaps table 0's second column to the measure,
            ' and the wait for 00:00:59 shows its countdown is running before the type changes.
            oHost.MouseOnGrid("OnMouseDown", 0, 1, 2)
            Assert.True(oHost.WaitFor(Function() oHost.Child("lbMin1").Text.Contains("00:00:59"), 5))

            oHost.Ctl.MostActiveType = MostActType.Volume

            ' One event names the new measure and the four periods; table 0's swap survives with
            ' the caption "Volume", while its rows and countdown start over.
            Assert.Equal({"ItemChange MostActiveVolume 1 2 3 4"}, oHost.lstEvents)
            Assert.Equal("Volume", oHost.Grid(0).TextMatrix(1, 2))
            Assert.Equal("Last", oHost.Grid(1).TextMatrix(1, 2))
            Assert.Equal("", oHost.Column(0, 1))
            Assert.Equal("Min(s) - 00:01:00 Min(s)", oHost.Child("lbMin1").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Job04_PeriodBox_RaisesItemChangeClearsItsTableAndRestartsItsCountdown()
        Using oHost As clsHost = New clsHost
            oHost.Feed(clsHost.LE("AAA", 10))

            ' Only period two changes, so only table 1 is cleared and restarted while table 0
            ' keeps AAA.
            oHost.Child("tbSetTime2").Text = "5"

            Assert.Equal({"ItemChange MostActiveValue 1 5 3 4"}, oHost.lstEvents)
            Assert.Equal("", oHost.Column(1, 1))
            Assert.Equal("AAA", oHost.Column(0, 1))
            Assert.Equal("Min(s) - 00:05:00 Min(s)", oHost.Child("lbMin2").Text)

            ' The example host feeds from its own thread; a table cleared meanwhile must not break
            ' the message being applied.
            Dim oFeed As Threading.Thread = New Threading.Thread(Sub()
                                                                     ' Symbols S0 to S49 are fed 3000 times while the
                                                                     ' test thread flips period one between 6 and 7,
                                                                     ' clearing table 0 over and over; the test passes
                                                                     ' only if no SendErrorMsg is raised meanwhile.
                                                                     For i As Integer = 1 To 3000
                                                                         oHost.Ctl.DataIn(clsHost.LE("S" & (i Mod 50), 10, dblVolume:=i))
                                                                     Next
                                                                 End Sub)
            oFeed.Start()
            Do While oFeed.IsAlive
                oHost.Ctl.PeriodValue1 = If(oHost.Ctl.PeriodValue1 = 6, 7, 6)
            Loop

            Assert.Empty(oHost.lstEvents.FindAll(Function(s) s.StartsWith("SendErrorMsg")))
        End Using
    End Sub

    <Fact>
    Public Sub Job05_Countdown_ClearsTheTableAtZeroAndStartsThePeriodAgain()
        Using oHost As clsHost = New clsHost
            oHost.Feed(clsHost.LE("AAA", 10))
            Assert.True(oHost.WaitFor(Function() oHost.Child("lbMin1").Text.Contains("00:00:59"), 5))
            Assert.Equal("AAA", oHost.Column(0, 1))

            ' Period one lasts a minute, so reaching 00:00:00 may take up to 65 seconds.
            Assert.True(oHost.WaitFor(Function() oHost.Child("lbMin1").Text.Contains("00:00:00"), 65))
            ' At zero only table 0 empties; table 1's longer period still holds AAA, and the
            ' countdown starts again from 00:01:00.
            Assert.Equal("", oHost.Column(0, 1))
            Assert.Equal("AAA", oHost.Column(1, 1))
            Assert.True(oHost.WaitFor(Function() oHost.Child("lbMin1").Text.Contains("00:01:00"), 5))
        End Using
    End Sub

    <Fact>
    Public Sub Job06_CaptionClick_SwapsColumnTwoBetweenLastAndTheMeasure()
        ' Under Trade the swapped caption reads "Deals" on the SortHeaderBgColor and shows 1 for
        ' AAA's single deal; table 1 still shows 10.00, so the swap is per table.
        Using oHost As clsHost = New clsHost(MostActType.Trade)
            oHost.Feed(clsHost.LE("AAA", 10))

            oHost.MouseOnGrid("OnMouseDown", 2, 1, 2)
            Assert.Equal("Deals", oHost.Grid(2).TextMatrix(1, 2))
            Assert.Equal(Color.DarkGreen, oHost.Grid(2).BackColorMatrix(1, 2))
            Assert.Equal("1", oHost.Column(2, 2))
            Assert.Equal("10.00", oHost.Column(1, 2))

            ' A second click on the same caption swaps back to Last on the HeaderBgColor.
            oHost.MouseOnGrid("OnMouseDown", 2, 1, 2)
            Assert.Equal("Last", oHost.Grid(2).TextMatrix(1, 2))
            Assert.Equal(Color.Navy, oHost.Grid(2).BackColorMatrix(1, 2))
            Assert.Equal("10.00", oHost.Column(2, 2))
        End Using
    End Sub

    <Fact>
    Public Sub Job07_MouseDownOnSymbol_RaisesDragOnlyForAFilledCell()
        Using oHost As clsHost = New clsHost
            oHost.Feed(clsHost.LE("AAA", 10, dblChg:=-1))

            ' Row 3 of table 3 is empty with one symbol fed, so only the click on row 2 raises
            ' Drag, coloured Red, the DownColor for AAA's change of -1.
            oHost.MouseOnGrid("OnMouseDown", 3, 3, 1)
            oHost.MouseOnGrid("OnMouseDown", 3, 2, 1)

            Assert.Equal({"Drag AAA Red"}, oHost.lstEvents)
        End Using
    End Sub

    <Fact>
    Public Sub Job08_DoubleClick_RaisesDoubleClickColumnForChangeAndPriceCells()
        Using oHost As clsHost = New clsHost
            ' With equal volumes BBB, at the higher price, is on row 2 of table 1 under Value.
            oHost.Feed(clsHost.LE("AAA", 10), clsHost.LE("BBB", 30))

            ' Columns 3 and 2 raise DoubleClickColumn with row 2 and the column, in that order,
            ' and the symbol column 1 raises nothing.
            For Each iCol As Integer In {3, 2, 1}
                oHost.MouseOnGrid("OnMouseDown", 1, 2, iCol)
                oHost.MouseOnGrid("OnMouseDoubleClick", 1, 2, iCol)
            Next
            ' Once the caption click has swapped column two to the measure, a double-click on it
            ' raises no event.
            oHost.MouseOnGrid("OnMouseDown", 1, 1, 2)
            oHost.MouseOnGrid("OnMouseDown", 1, 3, 2)
            oHost.MouseOnGrid("OnMouseDoubleClick", 1, 3, 2)

            Assert.Equal({"DoubleClickColumn BBB 2 3", "DoubleClickColumn BBB 2 2"}, oHost.lstEvents.FindAll(Function(s) s.StartsWith("DoubleClick")))
        End Using
    End Sub

    <Fact>
    Public Sub Job09_HoverOnSwapCaption_ShowsTheTooltipAndLinkColourUntilLeft()
        Using oHost As clsHost = New clsHost
            ' ToolTip1 is not public, so the test reads it by reflection.
            Dim oToolTip As ToolTip = CType(oHost.Ctl.GetType().GetProperty("ToolTip1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(oHost.Ctl, Nothing), ToolTip)

            ' Hovering the caption of column two shows its tooltip, the Coral highlight and the
            ' hand cursor.
            oHost.MouseOnGrid("OnMouseMove", 0, 1, 2)
            Assert.Equal({"MouseOverColumn Last"}, oHost.lstEvents)
            Assert.Equal("Swap to view ExcVal.", oToolTip.GetToolTip(oHost.Ctl.PictureBox))
            Assert.Equal(Color.Coral, oHost.Grid(0).BackColorMatrix(1, 2))
            Assert.Equal(Cursors.Hand, oHost.Ctl.PictureBox.Cursor)

            ' Moving to the Symbol caption raises MouseLeaveColumn before the next MouseOverColumn
            ' and puts back the header colour, default cursor and an inactive tooltip.
            oHost.MouseOnGrid("OnMouseMove", 0, 1, 1)
            Assert.Equal({"MouseOverColumn Last", "MouseLeaveColumn", "MouseOverColumn Symbol"}, oHost.lstEvents)
            Assert.Equal(Color.Navy, oHost.Grid(0).BackColorMatrix(1, 2))
            Assert.Equal(Cursors.Default, oHost.Ctl.PictureBox.Cursor)
            Assert.False(oToolTip.Active)
        End Using
    End Sub

    <Fact>
    Public Sub Job10_ClickOnPictureBoxPeriodBoxOrLabel_RaisesActived()
        Using oHost As clsHost = New clsHost
            ' The first period box answers a mouse down, the others a click; each raises one
            ' Actived.
            oHost.Mouse(oHost.Ctl.PictureBox, "OnMouseClick", New Point(5, 400))
            oHost.Mouse(oHost.Child("tbSetTime1"), "OnMouseDown", New Point(2, 2))
            oHost.Mouse(oHost.Child("tbSetTime3"), "OnMouseClick", New Point(2, 2))
            oHost.Mouse(oHost.Child("lbMin4"), "OnMouseClick", New Point(2, 2))

            Assert.Equal({"Actived", "Actived", "Actived", "Actived"}, oHost.lstEvents)
        End Using
    End Sub

    <Fact>
    Public Sub Job11_AppearanceSetters_RepaintCellsAtOnceAndDisplayVolumeRerenders()
        Using oHost As clsHost = New clsHost(MostActType.Volume)
            oHost.Feed(clsHost.LE("AAA", 10, dblChg:=1, dblVolume:=25))
            oHost.MouseOnGrid("OnMouseDown", 0, 1, 2)
            ' With DisplayVolume off, the swapped Volume column shows the fed 25 as 2,500.
            Assert.Equal("2,500", oHost.Column(0, 2))

            oHost.Ctl.UpColor = Color.Green
            ' A colour setter repaints existing cells at once, here the symbol and change cells of
            ' AAA's rising row.
            Assert.Equal(Color.Green, oHost.Grid(0).ForeColorMatrix(2, 1))
            Assert.Equal(Color.Green, oHost.Grid(0).ForeColorMatrix(2, 3))

            oHost.Ctl.VolumeColor = Color.Pink
            oHost.Ctl.HeaderBgColor = Color.Purple
            Assert.Equal(Color.Pink, oHost.Grid(0).ForeColorMatrix(2, 2))
            Assert.Equal(Color.Purple, oHost.Grid(0).BackColorMatrix(1, 1))
            ' HeaderBgColor repaints plain captions, but the swapped caption keeps
            ' SortHeaderBgColor.
            Assert.Equal(Color.DarkGreen, oHost.Grid(0).BackColorMatrix(1, 2))

            oHost.Ctl.DisplayVolume = True
            ' With DisplayVolume on the same deal reads 25, and table 1, never swapped, keeps its
            ' last price.
            Assert.Equal("25", oHost.Column(0, 2))
            Assert.Equal("10.00", oHost.Column(1, 2))
        End Using
    End Sub

    <Fact>
    Public Sub Job12_ResetProcess_PutsPeriodsViewsAndDataBack()
        Using oHost As clsHost = New clsHost
            oHost.Ctl.PeriodValue2 = 7
            oHost.MouseOnGrid("OnMouseDown", 0, 1, 2)
            oHost.Feed(clsHost.LE("AAA", 10))
            oHost.lstEvents.Clear()

            ' ResetProcess undoes the period change, the swap and the data, and raises one
            ' ItemChange with the default periods.
            oHost.Ctl.ResetProcess()

            Assert.Equal({"ItemChange MostActiveValue 1 2 3 4"}, oHost.lstEvents)
            Assert.Equal("2", oHost.Child("tbSetTime2").Text)
            Assert.Equal("Min(s) - 00:02:00 Min(s)", oHost.Child("lbMin2").Text)
            Assert.Equal("Last", oHost.Grid(0).TextMatrix(1, 2))
            Assert.Equal(Color.Navy, oHost.Grid(0).BackColorMatrix(1, 2))
            Assert.Equal("", oHost.Column(0, 1) & oHost.Column(3, 1))
        End Using
    End Sub

    <Fact>
    Public Sub Job13_Resize_ColumnsFollowTheWidthAboveTheirSampleTextAndTablesMove()
        Using oHost As clsHost = New clsHost
            oHost.oForm.Width = 1600
            Application.DoEvents()
            Dim iWidth As Integer = oHost.Ctl.PictureBox.Width

            ' Column 1 takes 9.8 percent of the picture box width, so a 1500-pixel box would give
            ' 147; each table starts 2 pixels after the one before, so table 3 sits at three times
            ' head width plus 2.
            Assert.Equal(CLng(Math.Round(9.8 * iWidth / 100)), oHost.Grid(0).ColumnWidth(1))
            Assert.Equal(oHost.Grid(0).Width + 2, oHost.Grid(1).LeftPos)
            Assert.Equal(3 * (oHost.Ctl.oListsOfGridList.oHeads(3).Width + 2), oHost.Grid(3).LeftPos)

            oHost.oForm.Width = 300
            Application.DoEvents()

            ' At 300 pixels the percentage is too narrow, and the column stays wider than it while
            ' the tables keep the 2-pixel gap.
            Assert.True(oHost.Grid(0).ColumnWidth(1) > Math.Round(9.8 * oHost.Ctl.PictureBox.Width / 100))
            Assert.Equal(oHost.Grid(0).Width + 2, oHost.Grid(1).LeftPos)
        End Using
    End Sub

    <Fact>
    Public Sub Job14_FailureInsideTheControl_RaisesSendErrorMsg()
        Using oHost As clsHost = New clsHost(bLoad:=False)
            oHost.Feed(clsHost.LE("AAA", 10))

            ' Without LoadControl the first DataIn fails inside and is reported as SendErrorMsg;
            ' the expected text, trailing space included, is the SubName the host records.
            Assert.Contains("SendErrorMsg Sub AddDataToGrid ", oHost.lstEvents)
        End Using
    End Sub
End Class
