''' <summary>売買データ入力 and 取引履歴, driven as a user does from a fresh data file.</summary>
Public Class TradeTests

    ''' <summary>
    ''' Types date, code, shares, price and fee into columns 0, 1, 3, 4 and 5, leaving column 2 for
    ''' the looked-up name. Moving to column 7 lets the grid compute the row: shares × price in
    ''' column 9, and that plus the fee in column 6.
    ''' </summary>
    Private Shared Sub EnterBuy(ByVal f As frmInputBai, ByVal row As Integer, ByVal day As Date, ByVal code As String, ByVal shares As Integer, ByVal price As Decimal, ByVal fee As Decimal)
        Ui.SetCell(f.dbgKai, row, 0, day)
        Ui.SetCell(f.dbgKai, row, 1, code)
        Ui.SetCell(f.dbgKai, row, 3, shares)
        Ui.SetCell(f.dbgKai, row, 4, price)
        Ui.SetCell(f.dbgKai, row, 5, fee)
        Ui.MoveTo(f.dbgKai, row, 7)
    End Sub

    ''' <summary>
    ''' The sell grid takes its fee in column 6. The cell then moves to column 15, beyond column 13
    ''' where the net profit is shown.
    ''' </summary>
    Private Shared Sub EnterSell(ByVal f As frmInputBai, ByVal row As Integer, ByVal day As Date, ByVal code As String, ByVal shares As Integer, ByVal price As Decimal, ByVal fee As Decimal)
        Ui.SetCell(f.dbgUri, row, 0, day)
        Ui.SetCell(f.dbgUri, row, 1, code)
        Ui.SetCell(f.dbgUri, row, 3, shares)
        Ui.SetCell(f.dbgUri, row, 4, price)
        Ui.SetCell(f.dbgUri, row, 6, fee)
        Ui.MoveTo(f.dbgUri, row, 15)
    End Sub

    ''' <summary>Two codes bought, 7203 also sold; saved on close.</summary>
    Friend Shared Sub EnterTrades(ByVal ui As Ui)
        Dim f As frmInputBai = ui.Open(Of frmInputBai)()
        ' These values give the figures other tests rely on: cost 100 × 1,500 + 1,050 = 151,050
        ' and proceeds 100 × 1,800 − 1,050 = 178,950. That is a gain of 27,900, or 22,320 after
        ' 15% and 5% tax.
        EnterBuy(f, 0, #6/3/2024#, "7203", 100, 1500D, 1050D)
        EnterBuy(f, 1, #6/10/2024#, "6758", 200, 3000D, 1050D)
        EnterSell(f, 0, #7/1/2024#, "7203", 100, 1800D, 1050D)
        f.Close()
    End Sub

    ''' <summary>The trades of EnterTrades, doubled twice by the program's own SQL: past the trial limit.</summary>
    Friend Shared Sub EnterTwelveTrades(ByVal ui As Ui)
        EnterTrades(ui)
        ' Each pass copies every row onto itself, 3 to 6 to 12. Only 区分, 約定日, 銘柄コード and 株数 are
        ' filled in the copies.
        For i As Integer = 1 To 2
            executeBySQL("INSERT INTO 売買データ (区分, 約定日, 銘柄コード, 株数) SELECT 区分, 約定日, 銘柄コード, 株数 FROM 売買データ")
        Next
    End Sub

    <Fact>
    Public Sub BuyAndSellAreComputedSavedAndShownAgain()
        Using ui As New Ui
            Dim f As frmInputBai = ui.Open(Of frmInputBai)()
            EnterBuy(f, 0, #6/3/2024#, "7203", 100, 1500D, 1050D)
            Assert.Equal("トヨタ自動車", f.dbgKai(0, 2))
            Assert.Equal(150000D, f.dbgKai(0, 9))
            Assert.Equal(151050D, f.dbgKai(0, 6))
            ' Entering a code adds it to lstMei as the code, a tab and the name.
            Assert.Contains("7203" & vbTab & "トヨタ自動車", f.lstMei.Items.Cast(Of String))
            EnterSell(f, 0, #7/1/2024#, "7203", 100, 1800D, 1050D)
            ' The history screen opens mid-entry. A memo typed in column 7 of the buy row is then
            ' committed by moving to column 0.
            f.btnToriHistory.PerformClick()
            Ui.Pump()
            Ui.SetCell(f.dbgKai, 0, 7, "NISA")
            Ui.MoveTo(f.dbgKai, 0, 0)
            f.Close()

            Dim rows As DataRowCollection = Ui.Table("売買データ").Rows
            Assert.Equal(2, rows.Count)
            Assert.Equal(0, rows(0)("区分"))
            Assert.Equal("NISA", rows(0)("メモ欄"))
            Assert.Equal(151050D, rows(0)("金額"))
            Dim sell As DataRow = rows(1)
            Assert.Equal(1, sell("区分"))
            ' 取得単価 1,511 is 151,050 / 100 = 1,510.5 rounded half up, while 取得価額 carries the buy's
            ' 151,050. 178,950 − 151,050 = 27,900, taxed 4,185 and 1,395.
            Assert.Equal({180000D, 178950D, 1511D, 151050D, 27900D, 4185D, 1395D, 22320D}, _
                         {sell("約定金額"), sell("金額"), sell("取得単価"), sell("取得価額"), sell("譲渡損益"), sell("所得税"), sell("住民税"), sell("実損益")})
            ' 回収率 is net over cost, 22,320 / 151,050, stored as a Single.
            Assert.Equal(CSng(22320 / 151050), sell("回収率"))
            Assert.Equal("トヨタ自動車", Ui.Table("売買銘柄情報").Select("銘柄コード = '7203'")(0)("銘柄名"))

            f = ui.Open(Of frmInputBai)()
            Assert.Equal(#6/3/2024#, f.dbgKai(0, 0))
            Assert.Equal(151050D, f.dbgKai(0, 6))
            Assert.Equal(22320D, f.dbgUri(0, 13))
            Assert.Empty(ui.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' A buy and a sell typed on the new-row lines with dates before the trades in their grids: the
    ''' view moves each row to its date on its first commit, and the values typed next stay in it.
    ''' </summary>
    <Fact>
    Public Sub BackDatedTradesKeepTheValuesTypedInTheirRows()
        Using ui As New Ui
            Dim f As frmInputBai = ui.Open(Of frmInputBai)()
            EnterBuy(f, 0, #6/1/2024#, "7203", 100, 1000D, 0D)
            EnterSell(f, 0, #8/1/2024#, "7203", 50, 1200D, 0D)
            f.Close()

            f = ui.Open(Of frmInputBai)()
            f.dbgKai.Focus()
            ' Row 1 is the new-row line below the single saved row. The values typed across the
            ' cells include an empty entry for the name column.
            Ui.MoveTo(f.dbgKai, 1, 0)
            Ui.TypeInCells(f.dbgKai, "2024/05/01", "6758", "", "100", "2000", "300")
            f.dbgUri.Focus()
            Ui.MoveTo(f.dbgUri, 1, 0)
            Ui.TypeInCells(f.dbgUri, "2024/07/01", "7203", "", "50", "1100", "200")
            f.Close()

            Dim buys As DataRow() = Ui.Table("売買データ").Select("区分 = 0", "約定日")
            Assert.Equal({"6758", "7203"}, {buys(0)("銘柄コード"), buys(1)("銘柄コード")})
            ' 6758: 100 × 2,000 + 300 = 200,300. 7203: 100 × 1,000 with no fee = 100,000.
            Assert.Equal({300D, 200300D, 0D, 100000D}, {buys(0)("手数料"), buys(0)("金額"), buys(1)("手数料"), buys(1)("金額")})
            Assert.Single(Ui.Table("売買銘柄情報").Select("銘柄コード = '6758'"))
            Dim sells As DataRow() = Ui.Table("売買データ").Select("区分 = 1", "約定日")
            ' The 07/01 sell is 50 × 1,100 − 200 = 54,800 against 50 × 1,000 = 50,000 of cost.
            ' That gives 4,800, taxed 720 and 240, for a net 3,840. The 08/01 sell of 50 at 1,200
            ' gives 60,000 − 50,000 = 10,000 and a net 8,000.
            Assert.Equal({200D, 54800D, 1000D, 50000D, 4800D, 720D, 240D, 3840D}, _
                         {sells(0)("手数料"), sells(0)("金額"), sells(0)("取得単価"), sells(0)("取得価額"), sells(0)("譲渡損益"), sells(0)("所得税"), sells(0)("住民税"), sells(0)("実損益")})
            Assert.Equal({0D, 60000D, 10000D, 1500D, 500D, 8000D}, _
                         {sells(1)("手数料"), sells(1)("金額"), sells(1)("譲渡損益"), sells(1)("所得税"), sells(1)("住民税"), sells(1)("実損益")})
            Assert.Empty(ui.Messages)
        End Using
    End Sub

    ''' <summary>On a fresh data file each empty entry grid keeps the first value typed into it.</summary>
    <Fact>
    Public Sub FirstValuesTypedOnEmptyGridsAreKept()
        Using ui As New Ui
            Dim f As frmInputBai = ui.Open(Of frmInputBai)()
            f.dbgKai.Focus()
            ' There is no MoveTo here, so typing starts in whatever cell the focused empty grid
            ' offers. The buy comes to 100 × 1,000 + 500 = 100,500. The sell gets no fee, so 50 ×
            ' 1,500 = 75,000.
            Ui.TypeInCells(f.dbgKai, "2024/06/03", "7203", "", "100", "1000", "500")
            f.dbgUri.Focus()
            Ui.TypeInCells(f.dbgUri, "2024/08/01", "7203", "", "50", "1500")
            f.Close()
            Dim h As frmInputHai = ui.Open(Of frmInputHai)()
            h.dbgJouZei.Focus()
            ' The dividend's tax cells are left empty and still come out at 15% and 5%, leaving
            ' 8,000 of 10,000.
            Ui.TypeInCells(h.dbgJouZei, "2024/09/30", "7203", "", "10000", "", "")
            h.Close()

            Dim rows As DataRowCollection = Ui.Table("売買データ").Rows
            Assert.Equal({#6/3/2024#, #8/1/2024#}, {rows(0)("約定日"), rows(1)("約定日")})
            Assert.Equal({100500D, 75000D}, {rows(0)("金額"), rows(1)("金額")})
            Dim dividend As DataRow = Ui.Table("配当金データ").Rows(0)
            Assert.Equal({#9/30/2024#, 8000D}, {dividend("配当日"), dividend("実益")})
            Assert.Empty(ui.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub UnknownCodeIsReported()
        Using ui As New Ui
            Dim f As frmInputBai = ui.Open(Of frmInputBai)()
            ' A code the program does not know is reported once the cell leaves the code column.
            Ui.SetCell(f.dbgKai, 0, 0, #6/3/2024#)
            Ui.SetCell(f.dbgKai, 0, 1, "0001")
            Ui.MoveTo(f.dbgKai, 0, 3)
            Assert.Contains(ui.Messages, Function(m) m.Contains("該当する銘柄コードはありません。"))
        End Using
    End Sub

    ''' <summary>Deleting the second buy of a code recomputes its sell from the first alone.</summary>
    <Fact>
    Public Sub DeletedBuyIsRemovedAndTheSellRecomputed()
        Using ui As New Ui
            Dim f As frmInputBai = ui.Open(Of frmInputBai)()
            EnterBuy(f, 0, #6/3/2024#, "7203", 100, 1500D, 1050D)
            EnterBuy(f, 1, #6/4/2024#, "7203", 100, 1600D, 1050D)
            EnterSell(f, 0, #7/1/2024#, "7203", 100, 1800D, 1050D)
            ' With both buys, 151,050 + 161,050 = 312,100 over 200 shares is 1,560.5 per share,
            ' rounded to 1,561, so 100 shares cost 156,100.
            Assert.Equal(156100D, f.dbgUri(0, 9))
            f.Close()

            f = ui.Open(Of frmInputBai)()
            Ui.DeleteRow(f.dbgKai, 1)
            Assert.Contains(ui.Messages, Function(m) m.Contains("選択されている買いデータを削除してもよろしいいですか？"))
            f.Close()

            Dim rows As DataRowCollection = Ui.Table("売買データ").Rows
            Assert.Equal(2, rows.Count)
            Assert.Equal(#6/3/2024#, rows(0)("約定日"))
            ' With the 06/04 buy gone, the sell takes the first buy alone: cost 151,050, gain
            ' 27,900, net 22,320.
            Assert.Equal({151050D, 27900D, 22320D}, {rows(1)("取得価額"), rows(1)("譲渡損益"), rows(1)("実損益")})
        End Using
    End Sub

    <Fact>
    Public Sub CodeListFiltersBothGridsAndRightClickRemovesACode()
        Using ui As New Ui
            EnterTrades(ui)
            Dim f As frmInputBai = ui.Open(Of frmInputBai)()
            ' Selecting a code and clicking the list filters both grids to it. 7203 has a buy and
            ' a sell, 6758 has no sell, and index 0 shows both buys.
            f.lstMei.SelectedIndex = f.lstMei.FindString("7203")
            Ui.Click(f.lstMei)
            Assert.Equal(1, f.BindingContext(f.dbgKai.DataSource).Count)
            Assert.Equal("7203", f.dbgKai(0, 1))
            Assert.Equal(1, f.BindingContext(f.dbgUri.DataSource).Count)
            f.lstMei.SelectedIndex = f.lstMei.FindString("6758")
            Ui.Click(f.lstMei)
            Assert.Equal(0, f.BindingContext(f.dbgUri.DataSource).Count)
            f.lstMei.SelectedIndex = 0
            Ui.Click(f.lstMei)
            Assert.Equal(2, f.BindingContext(f.dbgKai.DataSource).Count)

            ' A right click on 6758 removes it from the list and from 売買銘柄情報, but leaves its trade
            ' in 売買データ.
            f.lstMei.SelectedIndex = f.lstMei.FindString("6758")
            Ui.Click(f.lstMei, MouseButtons.Right)
            Assert.Equal(-1, f.lstMei.FindString("6758"))
            Assert.Empty(Ui.Table("売買銘柄情報").Select("銘柄コード = '6758'"))
            Assert.Single(Ui.Table("売買データ").Select("銘柄コード = '6758'"))
        End Using
    End Sub

    ''' <summary>The button shows every trade; the menu item those of the selected code.</summary>
    <Fact>
    Public Sub TradeHistoryShowsTheSavedTrades()
        Using ui As New Ui
            EnterTrades(ui)
            Dim f As frmInputBai = ui.Open(Of frmInputBai)()
            ' The 7974 buy is typed while the form stays open. The table already holds four rows
            ' when the history opens, so the history shows it.
            EnterBuy(f, 2, #8/1/2024#, "7974", 10, 9000D, 500D)
            f.btnToriHistory.PerformClick()
            Ui.Pump()
            Dim history As frmToriHistory = Application.OpenForms.OfType(Of frmToriHistory).Last()
            Assert.Equal(4, history.BindingContext(history.dbgToriHistory.DataSource, "売買データ").Count)
            Assert.Equal(4, Ui.Table("売買データ").Rows.Count)

            ' The menu item lists only the selected 7203: the buy shown as −151,050 with no
            ' profit, and the sale as +178,950 with its net 22,320.
            f.lstMei.SelectedIndex = f.lstMei.FindString("7203")
            Ui.Click(f.lstMei)
            f.mnuMenuTriHistory.PerformClick()
            Ui.Pump()
            history = Application.OpenForms.OfType(Of frmToriHistory).Last()
            Assert.Equal(2, history.BindingContext(history.dbgToriHistory.DataSource, "売買データ").Count)
            Assert.Equal({"買い", "売り"}, {history.dbgToriHistory(0, 1), history.dbgToriHistory(1, 1)})
            Assert.Equal(-151050D, CDec(history.dbgToriHistory(0, 6)))
            Assert.Equal(178950D, CDec(history.dbgToriHistory(1, 6)))
            Assert.True(IsDBNull(history.dbgToriHistory(0, 7)))
            Assert.Equal(22320D, CDec(history.dbgToriHistory(1, 7)))
        End Using
    End Sub

    ''' <summary>In the trial state more than 10 trades lock both grids.</summary>
    <Fact>
    Public Sub TrialLimitLocksTheGrids()
        Using ui As New Ui
            ' Opening the entry screen with twelve saved trades and no unlock is enough; nothing
            ' is typed before the check.
            EnterTwelveTrades(ui)
            Dim f As frmInputBai = ui.Open(Of frmInputBai)()
            Assert.Contains(ui.Messages, Function(m) m.Contains("試用回数が切れました。"))
            Assert.True(f.dbgKai.ReadOnly)
            Assert.True(f.dbgUri.ReadOnly)
        End Using
    End Sub

End Class
