''' <summary>The calculation modules on data sets built in memory.</summary>
Public Class CalcTests

    ''' <summary>
    ''' Two buys at different prices, then a sale of half: the acquisition price is the average
    ''' of the buys, rounded half up (102,100 / 200 = 510.5 gives 511).
    ''' </summary>
    <Fact>
    Public Sub AveragePriceOfTwoBuysRoundsHalfUp()
        Dim ds As New DataSet
        Dim dt As DataTable = ds.Tables.Add("売買データ")
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("区分", GetType(Integer))
        dt.Columns.Add("約定日", GetType(Date))
        dt.Columns.Add("銘柄コード", GetType(String))
        dt.Columns.Add("株数", GetType(Integer))
        For Each name As String In New String() {"金額", "取得単価", "取得価額", "譲渡損益"}
            dt.Columns.Add(name, GetType(Decimal))
        Next
        dt.Rows.Add(1, 0, #6/3/2024#, "7203", 100, 50050D, 0D, 0D, 0D)
        dt.Rows.Add(2, 0, #6/4/2024#, "7203", 100, 52050D, 0D, 0D, 0D)
        dt.Rows.Add(3, 1, #6/5/2024#, "7203", 100, 60000D, 0D, 0D, 0D)
        Dim price, cost As Decimal

        GetPriceComp(ds, False, "7203", 3, price, cost)

        Assert.Equal(511D, price)
        Assert.Equal(51100D, cost)
        Assert.Equal(8900D, dt.Rows(2)("譲渡損益"))
    End Sub

    ''' <summary>
    ''' The shipped transfer tax rates: 15% and 5% from 2014/01/01, 7% and 3% before; a loss is
    ''' not taxed.
    ''' </summary>
    <Fact>
    Public Sub TransferTaxTakesTheRateOfTheTradeDate()
        Using New Ui
            Dim income, resident As Decimal
            TransTaxComp(#6/3/2024#, 100000D, income, resident)
            Assert.Equal({15000D, 5000D}, {income, resident})
            TransTaxComp(#6/3/2013#, 100000D, income, resident)
            Assert.Equal({7000D, 3000D}, {income, resident})
            TransTaxComp(#6/3/2024#, -100000D, income, resident)
            Assert.Equal({0D, 0D}, {income, resident})
            TransTaxComp(#6/3/2024#, 123456789D, income, resident)
            Assert.Equal({18518518D, 6172839D}, {income, resident})
        End Using
    End Sub

End Class
