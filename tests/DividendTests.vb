''' <summary>配当金データ入力, driven as a user does from a fresh data file.</summary>
Public Class DividendTests

    ''' <summary>
    ''' Fills date, code and amount into columns 0, 1 and 3, leaving column 2 for the name the grid
    ''' looks up from the code. It then steps the current cell across columns 4 to 7, so the grid's
    ''' cell-change handling runs for the tax and net columns before the caller reads them.
    ''' </summary>
    Friend Shared Sub EnterDividend(ByVal f As frmInputHai, ByVal row As Integer, ByVal day As Date, ByVal code As String, ByVal amount As Decimal)
        Ui.SetCell(f.dbgJouZei, row, 0, day)
        Ui.SetCell(f.dbgJouZei, row, 1, code)
        Ui.SetCell(f.dbgJouZei, row, 3, amount)
        For col As Integer = 4 To 7
            Ui.MoveTo(f.dbgJouZei, row, col)
        Next
    End Sub

    ''' <summary>Taxes at the rate of the dividend's date (15% and 5%, before 2014 7% and 3%), rounded down to the yen.</summary>
    <Fact>
    Public Sub DividendTaxesAreComputedSavedAndShownAgain()
        Using ui As New Ui
            Dim f As frmInputHai = ui.Open(Of frmInputHai)()
            ' 10,001 at 15% is 1,500.15 and at 5% is 500.05, both cut to the yen, which leaves
            ' 10,001 − 1,500 − 500 = 8,001 as net.
            EnterDividend(f, 0, #6/3/2024#, "7203", 10001D)
            Assert.Equal("トヨタ自動車", f.dbgJouZei(0, 2))
            Assert.Equal({1500D, 500D, 8001D}, {CDec(f.dbgJouZei(0, 4)), CDec(f.dbgJouZei(0, 5)), CDec(f.dbgJouZei(0, 6))})
            ' A date in 2013 takes the older rates: 700 and 300 on 10,000, net 9,000. The total
            ' box then shows 8,001 + 9,000 = 17,001.
            EnterDividend(f, 1, #12/31/2013#, "6758", 10000D)
            Assert.Equal({700D, 300D, 9000D}, {CDec(f.dbgJouZei(1, 4)), CDec(f.dbgJouZei(1, 5)), CDec(f.dbgJouZei(1, 6))})
            Assert.Equal("17,001", f.txt損益計.Text)
            Assert.Equal(Drawing.Color.Blue, f.txt損益計.ForeColor)
            f.Close()

            Dim rows As DataRowCollection = Ui.Table("配当金データ").Rows
            Assert.Equal(2, rows.Count)
            Assert.Equal({10001D, 1500D, 500D, 8001D}, {rows(0)("配当金"), rows(0)("所得税"), rows(0)("住民税"), rows(0)("実益")})
            ' After reopening, the 2024 dividend is in row 1 and the 2013 one in row 0, so the
            ' reloaded grid lists rows by date, not by entry order.
            f = ui.Open(Of frmInputHai)()
            Assert.Equal(8001D, CDec(f.dbgJouZei(1, 6)))
            Assert.Equal(#6/3/2024#, f.dbgJouZei(1, 0))
            ' 123,456,789 gives 18,518,518.35 and 6,172,839.45 before the cut, so rounding down
            ' also holds on large amounts.
            EnterDividend(f, 2, #6/4/2024#, "7203", 123456789D)
            Assert.Equal({18518518D, 6172839D}, {CDec(f.dbgJouZei(2, 4)), CDec(f.dbgJouZei(2, 5))})
            Assert.Empty(ui.Messages)
        End Using
    End Sub

    ''' <summary>With 配当金税の自動計算 off in システム情報, the typed taxes give 実益.</summary>
    <Fact>
    Public Sub TaxesTypedByHandWhileAutomaticTaxIsOff()
        Using ui As New Ui
            Dim info As frmSysInfo = ui.Open(Of frmSysInfo)()
            info.chk配当金税.Checked = False
            info.Close()
            Dim f As frmInputHai = ui.Open(Of frmInputHai)()
            EnterDividend(f, 0, #6/3/2024#, "7203", 10000D)
            Assert.Equal({0D, 0D, 10000D}, {CDec(f.dbgJouZei(0, 4)), CDec(f.dbgJouZei(0, 5)), CDec(f.dbgJouZei(0, 6))})
            ' With the setting off, moving through the tax columns left both at zero and net equal
            ' to the amount. The hand-typed 1,000 and 300 give 10,000 − 1,300 = 8,700 once the
            ' cell moves on to column 6.
            Ui.SetCell(f.dbgJouZei, 0, 4, 1000D)
            Ui.SetCell(f.dbgJouZei, 0, 5, 300D)
            Ui.MoveTo(f.dbgJouZei, 0, 6)
            f.Close()
            Dim row As DataRow = Ui.Table("配当金データ").Rows(0)
            Assert.Equal({1000D, 300D, 8700D}, {row("所得税"), row("住民税"), row("実益")})
        End Using
    End Sub

    <Fact>
    Public Sub CodeSelectionFiltersAndDeleteRemovesADividend()
        Using ui As New Ui
            TradeTests.EnterTrades(ui)
            Dim f As frmInputHai = ui.Open(Of frmInputHai)()
            EnterDividend(f, 0, #6/3/2024#, "7203", 10000D)
            EnterDividend(f, 1, #6/4/2024#, "6758", 20000D)
            f.Close()

            f = ui.Open(Of frmInputHai)()
            ' Choosing 6758 narrows the grid to its single dividend, and the total follows the
            ' filter: 20,000 less 3,000 and 1,000 is 16,000. Index 0 brings both rows back.
            f.cboMeiSel.SelectedIndex = f.cboMeiSel.FindString("6758")
            Ui.Pump()
            Assert.Equal(1, f.BindingContext(f.dbgJouZei.DataSource).Count)
            Assert.Equal("6758", f.dbgJouZei(0, 1))
            Assert.Equal("16,000", f.txt損益計.Text)
            f.cboMeiSel.SelectedIndex = 0
            Ui.Pump()
            Assert.Equal(2, f.BindingContext(f.dbgJouZei.DataSource).Count)

            ' Row 0 is the earlier 7203 dividend, so after the confirmation and close only the
            ' 6758 row is left in the table.
            Ui.DeleteRow(f.dbgJouZei, 0)
            Assert.Contains(ui.Messages, Function(m) m.Contains("削除してもよろしいいですか？"))
            f.Close()
            Assert.Equal("6758", Ui.Table("配当金データ").Rows.Cast(Of DataRow).Single()("銘柄コード"))
        End Using
    End Sub

End Class
