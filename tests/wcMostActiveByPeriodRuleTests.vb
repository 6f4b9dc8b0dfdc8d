''' <summary>
''' The rules the jobs rest on: ranking, the three measures, change and colour, the period check,
''' long period labels and the lines DataIn drops.
''' </summary>
Public Class wcMostActiveByPeriodRuleTests
    <Fact>
    Public Sub Ranking_LargestFirstTiesByCodeZeroAfterPositivesAndBeforeNegatives()
        Using oHost As clsHost = New clsHost
            oHost.Feed(clsHost.LE("NEG", 10, dblVolume:=-5), clsHost.LE("ZERO", 10, dblVolume:=0), clsHost.LE("BBB", 10, dblVolume:=50), clsHost.LE("AAA", 5, dblVolume:=100), clsHost.LE("TOP", 10, dblVolume:=60))

            ' With the default measure of volume times last: TOP 10×60=600, AAA 5×100=500, BBB
            ' 10×50=500, ZERO 0 and NEG 10×−5=−50. AAA and BBB tie at 500 and are ordered by code,
            ' zero sits after every positive, and the negative comes last.
            Assert.Equal("TOP,AAA,BBB,ZERO,NEG", oHost.Column(0, 1))
        End Using
    End Sub

    <Fact>
    Public Sub Trade_CountsDealsNotVolume()
        Using oHost As clsHost = New clsHost(MostActType.Trade)
            oHost.Feed(clsHost.LE("BIG", 10, dblVolume:=9000), clsHost.LE("MANY", 10, dblVolume:=1), clsHost.LE("MANY", 10, dblVolume:=1))
            oHost.MouseOnGrid("OnMouseDown", 0, 1, 2)

            ' Trade ranks by the number of lines per code, not by size: MANY has two deals and BIG
            ' has one, even though BIG's volume is 9000.
            Assert.Equal("MANY,BIG", oHost.Column(0, 1))
            Assert.Equal("2,1", oHost.Column(0, 2))
        End Using
    End Sub

    <Fact>
    Public Sub Value_SumsVolumeTimesLastAndShowsThousandsOfTheBoardLot()
        Using oHost As clsHost = New clsHost
            oHost.Feed(clsHost.LE("AAA", 5, dblVolume:=100), clsHost.LE("AAA", 5.1, dblVolume:=200), clsHost.LE("BBB", 100, dblVolume:=10))
            oHost.MouseOnGrid("OnMouseDown", 0, 1, 2)

            Assert.Equal("AAA,BBB", oHost.Column(0, 1))
            ' AAA is 100×5 + 200×5.1 = 1520 and BBB is 10×100 = 1000. With a board lot of 100,
            ' 1520×100/1000 shows as 152.00 and 1000×100/1000 shows as 100.00.
            Assert.Equal("152.00,100.00", oHost.Column(0, 2))
        End Using
    End Sub

    <Fact>
    Public Sub Volume_SumsTradedSizeAndShowsItTimesTheBoardLot()
        Using oHost As clsHost = New clsHost(MostActType.Volume)
            oHost.Feed(clsHost.LE("AAA", 1, dblVolume:=300), clsHost.LE("BBB", 100, dblVolume:=700), clsHost.LE("AAA", 1, dblVolume:=500))
            oHost.MouseOnGrid("OnMouseDown", 0, 1, 2)

            Assert.Equal("AAA,BBB", oHost.Column(0, 1))
            ' AAA sums 300+500 = 800 and BBB is 700. Times a lot of 100 these become 80,000 and
            ' 70,000, so the comma-joined column reads as two thousands-grouped numbers.
            Assert.Equal("80,000,70,000", oHost.Column(0, 2))
        End Using
    End Sub

    <Fact>
    Public Sub Change_ComesFromTheFeedOrTheIpoPriceOrIsNotAvailable()
        Using oHost As clsHost = New clsHost
            oHost.Feed(clsHost.LE("FEED", 10, dblPrev:=9, dblChg:=1, dblVolume:=300), clsHost.LE("IPO", 12.5, dblPrev:=0, dblChg:=7, dblVolume:=200, dblIPO:=10), clsHost.LE("NONE", 5, dblPrev:=0, dblChg:=3, dblVolume:=100))

            ' Ranked by value: FEED 3000, IPO 2500, NONE 500.
            Assert.Equal("FEED,IPO,NONE", oHost.Column(0, 1))
            ' FEED keeps its fed change of 1. IPO has no previous price, so its fed 7 is ignored
            ' and the change is 12.5−10 = 2.50. NONE has neither a previous price nor an IPO
            ' price, so it shows N/A.
            Assert.Equal("1.00,2.50,N/A", oHost.Column(0, 3))
            ' Data rows start at grid row 2, so row 4 is NONE. Its symbol takes the no-change
            ' colour.
            Assert.Equal(Color.Yellow, oHost.Grid(0).ForeColorMatrix(4, 1))
        End Using
    End Sub

    <Fact>
    Public Sub SymbolColour_CeilingFloorUpDownAndNoChange()
        Using oHost As clsHost = New clsHost
            oHost.Feed(clsHost.LE("CEIL", 99, dblChg:=5, dblVolume:=500), clsHost.LE("FLOOR", 1, dblChg:=-5, dblVolume:=4000), clsHost.LE("UP", 11, dblChg:=1, dblVolume:=300), clsHost.LE("DOWN", 9, dblChg:=-1, dblVolume:=200), clsHost.LE("FLAT", 10, dblChg:=0, dblVolume:=100))

            Assert.Equal("CEIL,FLOOR,UP,DOWN,FLAT", oHost.Column(0, 1))
            Dim arrExpected As Color() = {Color.Cyan, Color.Magenta, Color.Lime, Color.Red, Color.Yellow}
            Dim arrChange As Color() = {Color.Lime, Color.Red, Color.Lime, Color.Red, Color.Yellow}
            For i As Integer = 0 To 4
                ' Row i+2 holds the i-th ranked code. Column 1 separates ceiling and floor from
                ' plain up and down, while column 3 only shows the direction.
                Assert.Equal(arrExpected(i), oHost.Grid(0).ForeColorMatrix(i + 2, 1))
                Assert.Equal(arrChange(i), oHost.Grid(0).ForeColorMatrix(i + 2, 3))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PeriodBox_EmptyZeroOrDotPutsTheOldValueBack()
        Using oHost As clsHost = New clsHost
            Dim oBox As Control = oHost.Child("tbSetTime3")

            ' An empty box, zero and a non-integer each put the previous 3 back into the box.
            For Each strText As String In {"", "0", "1.5"}
                oBox.Text = strText
                Assert.Equal("3", oBox.Text)
            Next

            Assert.Equal(3.0, oHost.Ctl.PeriodValue3)
            ' None of the rejected entries raised an event.
            Assert.Empty(oHost.lstEvents)
        End Using
    End Sub

    <Fact>
    Public Sub PeriodLabel_SixtyMinutesOrMoreShowHours()
        Using oHost As clsHost = New clsHost
            oHost.Ctl.PeriodValue1 = 90
            oHost.Ctl.PeriodValue4 = 120

            ' 90 minutes becomes 01:30:00, so any period of 60 minutes or more is shown as hours,
            ' minutes and seconds.
            Assert.Equal("Min(s) - 01:30:00 Min(s)", oHost.Child("lbMin1").Text)
            Assert.Equal("Min(s) - 02:00:00 Min(s)", oHost.Child("lbMin4").Text)
        End Using
    End Sub

    <Fact>
    Public Sub DataIn_DropsEmptyTextOtherTypesAndLinesWhileStopAuthIsFalseOrARebuildRuns()
        Using oHost As clsHost = New clsHost
            ' FlagDo is private, so reflection is the only way the test can drive it.
            Dim oFlagDo As FieldInfo = GetType(wcMostActiveByPeriod).GetField("FlagDo", BindingFlags.Instance Or BindingFlags.NonPublic)

            ' Both lines are dropped: the empty text, and the line whose type is not LE.
            oHost.Feed("", "IX|SET|1400|1398|2|100|0|-|100|-|0|0|-")
            ' A rebuild holds FlagDo False while it runs; every line meanwhile is dropped.
            oFlagDo.SetValue(oHost.Ctl, False)
            oHost.Feed(clsHost.LE("AAA", 10), clsHost.LE("BBB", 10))
            oFlagDo.SetValue(oHost.Ctl, True)
            ' With FlagDo restored, the next line is dropped only because StopAuth is False.
            oHost.Ctl.StopAuth = False
            oHost.Feed(clsHost.LE("AAA", 10))

            ' No line reached the grid and no event was raised.
            Assert.Equal("", oHost.Column(0, 1))
            Assert.Empty(oHost.lstEvents)
        End Using
    End Sub
End Class
