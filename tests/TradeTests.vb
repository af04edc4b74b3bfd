''' <summary>売買データ入力 and 取引履歴, driven as a user does from a fresh data file.</summary>
Public Class TradeTests

    Private Shared Sub EnterBuy(ByVal f As frmInputBai, ByVal row As Integer, ByVal day As Date, ByVal code As String, ByVal shares As Integer, ByVal price As Decimal, ByVal fee As Decimal)
        Ui.SetCell(f.dbgKai, row, 0, day)
        Ui.SetCell(f.dbgKai, row, 1, code)
        Ui.SetCell(f.dbgKai, row, 3, shares)
        Ui.SetCell(f.dbgKai, row, 4, price)
        Ui.SetCell(f.dbgKai, row, 5, fee)
        Ui.MoveTo(f.dbgKai, row, 7)
    End Sub

    Private Shared Sub EnterSell(ByVal f As frmInputBai, ByVal row As Integer, ByVal day As Date, ByVal code As String, ByVal shares As Integer, ByVal price As Decimal, ByVal fee As Decimal)
        Ui.SetCell(f.dbgUri, row, 0, day)
        Ui.SetCell(f.dbgUri, row, 1, code)
        Ui.SetCell(f.dbgUri, row, 3, shares)
        Ui.SetCell(f.dbgUri, row, 4, price)
        Ui.SetCell(f.dbgUri, row, 6, fee)
        Ui.MoveTo(f.dbgUri, row, 15)
    End Sub

    <Fact>
    Public Sub BuyThenSellAreComputedAndSaved()
        Using ui As New Ui
            Dim f As frmInputBai = ui.Open(Of frmInputBai)()
            EnterBuy(f, 0, #6/3/2024#, "7203", 100, 1500D, 1050D)
            Assert.Equal("トヨタ自動車", f.dbgKai(0, 2))
            Assert.Equal(150000D, f.dbgKai(0, 9))
            Assert.Equal(151050D, f.dbgKai(0, 6))
            EnterSell(f, 0, #7/1/2024#, "7203", 100, 1800D, 1050D)
            f.Close()

            Dim rows As DataRowCollection = Ui.Rows("SELECT * FROM 売買データ ORDER BY ID")
            For Each m In ui.Messages : Console.WriteLine("MSG " & m) : Next
            For Each r As DataRow In rows : Console.WriteLine(String.Join(",", r.ItemArray)) : Next
            Assert.Equal(2, rows.Count)
            Assert.Equal(0, rows(0)("区分"))
            Assert.Equal(151050D, rows(0)("金額"))
            Dim sell As DataRow = rows(1)
            Assert.Equal(1, sell("区分"))
            Assert.Equal(178950D, sell("金額"))
            Assert.Equal(1511D, sell("取得単価"))
            Assert.Equal(151050D, sell("取得価額"))
            Assert.Equal(27900D, sell("譲渡損益"))
            Assert.Equal(4185D, sell("所得税"))
            Assert.Equal(1395D, sell("住民税"))
            Assert.Equal(22320D, sell("実損益"))
            Assert.Equal(CSng(22320 / 151050), sell("回収率"))
            Assert.Equal("トヨタ自動車", Ui.Rows("SELECT 銘柄名 FROM 売買銘柄情報 WHERE 銘柄コード = '7203'")(0)(0))
        End Using
    End Sub

End Class
