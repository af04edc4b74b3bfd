''' <summary>
''' The four report screens on trades and a dividend entered beforehand through the entry screens:
''' 7203 bought 2024/06/03 and sold 2024/07/01 for a gain of 22,320, 6758 bought 2024/06/10 and held.
''' </summary>
Public Class ReportTests

    ''' <summary>
    ''' Counts through the form's binding manager for the grid's source and member, so the result is
    ''' the number of rows the grid shows after any filter, not a table size.
    ''' </summary>
    Private Shared Function RowCount(ByVal grid As DataGrid) As Integer
        Return grid.BindingContext(grid.DataSource, grid.DataMember).Count
    End Function

    ''' <summary>
    ''' Looks up the three total boxes by control name, which lets the daily, monthly and yearly
    ''' forms share one check.
    ''' </summary>
    Private Shared Sub AssertTotals(ByVal f As Form, ByVal profit As String, ByVal cost As String, ByVal rate As String)
        Assert.Equal({profit, cost, rate}, {f.Controls("txt損益計").Text, f.Controls("txt取得価額計").Text, f.Controls("txt回収率計").Text})
    End Sub

    <Fact>
    Public Sub DailyReportHasADayPerRowAndChecksThePeriod()
        Using ui As New Ui
            TradeTests.EnterTrades(ui)
            Dim f As frmDayComp = ui.Open(Of frmDayComp)()
            ' The opening period spans June and July: 30 + 31 = 61 one-day rows, days without
            ' trades included. The sale of 2024/07/01 is therefore row 30.
            Assert.Equal(61, RowCount(f.dbgDayComp))
            Assert.Equal(#6/1/2024#, f.dbgDayComp(0, 0))
            Assert.Equal(100, f.dbgDayComp(2, 1))
            Assert.Equal(#7/1/2024#, f.dbgDayComp(30, 0))
            ' The 22,320 is after tax: 178,950 received less 151,050 cost is 27,900, less 4,185
            ' and 1,395 of tax. 22,320 / 151,050 ≈ 0.148 shows as 14.8%.
            Assert.Equal({100D, 22320D, 151050D}, {CDec(f.dbgDayComp(30, 2)), CDec(f.dbgDayComp(30, 3)), CDec(f.dbgDayComp(30, 4))})
            Assert.Equal(22320 / 151050, CDbl(f.dbgDayComp(30, 8)), 6)
            Assert.Equal("1勝0敗0分", f.dbgDayComp(30, 9))
            AssertTotals(f, "22,320", "151,050", "14.8%")
            Assert.Equal("1勝0敗0分", f.txt勝敗計.Text)

            Ui.TypeText(f.txt期間自, "2024/07/01")
            Ui.TypeText(f.txt期間至, "2024/07/31")
            f.btn集計.PerformClick()
            Assert.Equal(31, RowCount(f.dbgDayComp))
            AssertTotals(f, "22,320", "151,050", "14.8%")

            Ui.TypeText(f.txt期間至, "2024/13/45")
            Assert.Contains(ui.Messages, Function(m) m.Contains("正しい日付を入力してください。"))
            f.txt期間至.Text = ""
            f.btn集計.PerformClick()
            Assert.Contains(ui.Messages, Function(m) m.Contains("至日付を入力してください。"))
            ' An end before the start is refused, and the grid keeps its previous 31 rows.
            f.txt期間至.Text = "2024/06/30"
            f.btn集計.PerformClick()
            Assert.Contains(ui.Messages, Function(m) m.Contains("期間自より大きい日付を入力してください。"))
            Assert.Equal(31, RowCount(f.dbgDayComp))

            ' An empty start is accepted once an end is given; an end before every trade yields no
            ' rows.
            f.txt期間自.Text = ""
            f.txt期間至.Text = "2024/05/31"
            f.btn集計.PerformClick()
            Assert.Equal(0, RowCount(f.dbgDayComp))
        End Using
    End Sub

    <Fact>
    Public Sub MonthlyReportSumsTheTradesOfEachMonth()
        Using ui As New Ui
            TradeTests.EnterTrades(ui)
            Dim f As frmMonthComp = ui.Open(Of frmMonthComp)()
            Assert.Equal(2, RowCount(f.dbgMonthComp))
            Assert.Equal({#6/1/2024#, #7/1/2024#}, {f.dbgMonthComp(0, 0), f.dbgMonthComp(1, 0)})
            ' June's 300 is the 100 and 200 shares bought that month; each row is dated on the
            ' first of its month.
            Assert.Equal(300, f.dbgMonthComp(0, 1))
            Assert.Equal({100D, 22320D, 151050D}, {CDec(f.dbgMonthComp(1, 2)), CDec(f.dbgMonthComp(1, 3)), CDec(f.dbgMonthComp(1, 4))})
            Assert.Equal("1勝0敗0分", f.dbgMonthComp(1, 9))
            AssertTotals(f, "22,320", "151,050", "14.8%")

            ' Starting mid-July still brings in the sale of 2024/07/01, so the period is applied
            ' by whole months, and August appears as a row of its own.
            Ui.TypeText(f.txt期間自, "2024/07/15")
            Ui.TypeText(f.txt期間至, "2024/08/15")
            f.btn集計.PerformClick()
            Assert.Equal(2, RowCount(f.dbgMonthComp))
            Assert.Equal({#7/1/2024#, #8/1/2024#}, {f.dbgMonthComp(0, 0), f.dbgMonthComp(1, 0)})
            AssertTotals(f, "22,320", "151,050", "14.8%")

            f.txt期間自.Text = ""
            f.txt期間至.Text = "2024/05/31"
            f.btn集計.PerformClick()
            Assert.Equal(0, RowCount(f.dbgMonthComp))
        End Using
    End Sub

    <Fact>
    Public Sub YearlyReportMovesItsPeriodByAYear()
        Using ui As New Ui
            ' On a fresh file with an empty start the report has no rows; the form is reopened
            ' after trades exist.
            Dim f As frmYearComp = ui.Open(Of frmYearComp)()
            f.txt期間自.Text = ""
            f.btn集計.PerformClick()
            Assert.Equal(0, RowCount(f.dbgYearComp))
            f.Close()

            TradeTests.EnterTrades(ui)
            f = ui.Open(Of frmYearComp)()
            Assert.Equal(1, RowCount(f.dbgYearComp))
            Assert.Equal({"2024年", "2024年"}, {f.txt期間自.Text, f.txt期間至.Text})
            Assert.Equal({300, 100}, {f.dbgYearComp(0, 1), f.dbgYearComp(0, 2)})
            AssertTotals(f, "22,320", "151,050", "14.8%")

            ' From 2024年 at both ends, one step down at the start gives 2023年. Two steps up and
            ' one down at the end give 2025年, so there are three year rows with 2024 in the
            ' middle.
            f.btn自減.PerformClick()
            f.btn至増.PerformClick()
            f.btn至増.PerformClick()
            f.btn至減.PerformClick()
            f.btn集計.PerformClick()
            Assert.Equal({"2023年", "2025年"}, {f.txt期間自.Text, f.txt期間至.Text})
            Assert.Equal(3, RowCount(f.dbgYearComp))
            Assert.Equal(#1/1/2024#, f.dbgYearComp(1, 0))
            Assert.Equal(22320D, CDec(f.dbgYearComp(1, 3)))

            f.txt期間至.Text = ""
            f.btn集計.PerformClick()
            ' The message text is expected to begin with this screen's title, 年別損益集計.
            Assert.Contains(ui.Messages, Function(m) m.StartsWith("年別損益集計") AndAlso m.Contains("至日付を入力してください。"))

            f.txt期間自.Text = ""
            f.txt期間至.Text = "2023年"
            f.btn集計.PerformClick()
            Assert.Equal(0, RowCount(f.dbgYearComp))
        End Using
    End Sub

    <Fact>
    Public Sub SecurityReportHasARowPerCodeWithDividendsAndHoldings()
        Using ui As New Ui
            TradeTests.EnterTrades(ui)
            Dim hai As frmInputHai = ui.Open(Of frmInputHai)()
            DividendTests.EnterDividend(hai, 0, #6/20/2024#, "7203", 10000D)
            hai.Close()

            Dim f As frmMeiComp = ui.Open(Of frmMeiComp)()
            ' 7203 adds the dividend's net 8,000 (10,000 less 15% and 5%) to its gain of 22,320,
            ' giving 30,320. It holds 0 shares and spans its first and last trade dates. 6758,
            ' never sold, holds 200.
            Assert.Equal(2, RowCount(f.dbgMeiComp))
            Assert.Equal({"トヨタ自動車", "1勝0敗0分"}, {f.dbgMeiComp(0, 1), f.dbgMeiComp(0, 2)})
            Assert.Equal({22320D, 8000D, 30320D, 151050D, 0D}, {CDec(f.dbgMeiComp(0, 3)), CDec(f.dbgMeiComp(0, 4)), CDec(f.dbgMeiComp(0, 5)), CDec(f.dbgMeiComp(0, 6)), CDec(f.dbgMeiComp(0, 8))})
            Assert.Equal(22320 / 151050, CDbl(f.dbgMeiComp(0, 7)), 6)
            Assert.Equal({#6/3/2024#, #7/1/2024#}, {f.dbgMeiComp(0, 9), f.dbgMeiComp(0, 10)})
            Assert.Equal({"ソニーグループ", "200"}, {f.dbgMeiComp(1, 1), CStr(f.dbgMeiComp(1, 8))})
            Assert.Equal({"22,320", "8,000", "30,320", "14.8%"}, {f.txt損益計.Text, f.txt配当金計.Text, f.txt実損益計.Text, f.txt回収率計.Text})

            ' Ticking 現保有銘柄 keeps only codes with shares still held; the second click clears it.
            Ui.Click(f.chk現保有銘柄)
            Assert.Equal(1, RowCount(f.dbgMeiComp))
            Assert.Equal("ソニーグループ", f.dbgMeiComp(0, 1))

            Ui.Click(f.chk現保有銘柄)
            ' Both ends are inclusive: 6758's buy on 06/10 drops out, while the 06/20 dividend and
            ' the 07/01 sale of 7203 stay.
            Ui.TypeText(f.txt期間自, "2024/06/20")
            Ui.TypeText(f.txt期間至, "2024/07/01")
            f.btn集計.PerformClick()
            Assert.Equal(1, RowCount(f.dbgMeiComp))
            Assert.Equal({"22,320", "8,000"}, {f.txt損益計.Text, f.txt配当金計.Text})

            ' Toggling the check box reruns the period check, so the empty end is reported and the
            ' grid keeps its one row.
            f.txt期間至.Text = ""
            Ui.Click(f.chk現保有銘柄)
            Assert.Contains(ui.Messages, Function(m) m.Contains("至日付を入力してください。"))
            Assert.Equal(1, RowCount(f.dbgMeiComp))
        End Using
    End Sub

End Class
