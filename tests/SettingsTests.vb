''' <summary>銘柄マスタ, the tax rate screens, システム情報 and the unlock dialog, from a fresh data file.</summary>
Public Class SettingsTests

    <Fact>
    Public Sub SecurityMasterRefusesADuplicateCodeAndInTheTrialStateItsChanges()
        Using ui As New Ui
            Dim f As frmMeigaraSet = ui.Open(Of frmMeigaraSet)()
            Ui.SetCell(f.dbgJouZei, 0, 0, f.dbgJouZei(0, 0))
            Assert.Empty(ui.Messages)
            f.btnNew.PerformClick()
            Ui.Pump()
            Assert.Equal(5, f.dbgJouZei.CurrentCell.RowNumber)
            Assert.NotNull(Record.Exception(Sub() Ui.SetCell(f.dbgJouZei, 5, 0, "7203")))
            Assert.Contains(ui.Messages, Function(m) m.Contains("既に登録されています。"))
            Assert.True(IsDBNull(f.dbgJouZei(5, 0)))
            Ui.SetCell(f.dbgJouZei, 5, 0, "9432")
            Ui.SetCell(f.dbgJouZei, 5, 1, "日本電信電話")
            Ui.MoveTo(f.dbgJouZei, 5, 0)
            ui.Messages.Clear()
            f.Close()
            Assert.NotEmpty(ui.Messages)
            Assert.Equal(5, Ui.Table("銘柄マスタ").Rows.Count)
        End Using
    End Sub

    ''' <summary>A changed transfer tax rate is saved on close and taxes the next sale.</summary>
    <Fact>
    Public Sub TransferTaxRateIsSavedAndUsed()
        Using ui As New Ui
            Dim f As frmJouZeiSet = ui.Open(Of frmJouZeiSet)()
            Ui.SetCell(f.dbgJouZei, 0, 3, 20.5F)
            Ui.MoveTo(f.dbgJouZei, 1, 3)
            f.Close()
            Assert.Equal(20.5F, Ui.Table("税区分マスタ").Rows(0)("新税率"))
            Dim income, resident As Decimal
            TransTaxComp(#6/3/2024#, 100000D, income, resident)
            Assert.Equal({20500D, 5000D}, {income, resident})
        End Using
    End Sub

    ''' <summary>A changed dividend tax date is saved on close and the next dividend takes the old rates.</summary>
    <Fact>
    Public Sub DividendTaxDateIsSavedAndUsed()
        Using ui As New Ui
            Dim f As frmHaiZeiSet = ui.Open(Of frmHaiZeiSet)()
            Ui.SetCell(f.dbgJouZei, 0, 2, #1/1/2025#)
            Ui.SetCell(f.dbgJouZei, 1, 2, #1/1/2025#)
            Ui.MoveTo(f.dbgJouZei, 0, 2)
            f.Close()
            Dim hai As frmInputHai = ui.Open(Of frmInputHai)()
            DividendTests.EnterDividend(hai, 0, #6/3/2024#, "7203", 10000D)
            Assert.Equal({700D, 300D}, {CDec(hai.dbgJouZei(0, 4)), CDec(hai.dbgJouZei(0, 5))})
            Assert.Empty(ui.Errors)
        End Using
    End Sub

    ''' <summary>With 譲渡税の自動計算 off a sale carries no tax.</summary>
    <Fact>
    Public Sub SystemInfoSavesTheSettingsAndTheTradeScreenFollowsThem()
        Using ui As New Ui
            Dim info As frmSysInfo = ui.Open(Of frmSysInfo)()
            Assert.True(info.lbl試用版.Visible)
            Assert.True(info.btn解除キー.Visible)
            info.chk譲渡税.Checked = False
            info.Close()
            Assert.False(CBool(Ui.Table("システム").Rows(0)("譲渡税の自動計算")))

            TradeTests.EnterTrades(ui)
            Dim sell As DataRow = Ui.Table("売買データ").Select("区分 = 1")(0)
            Assert.Equal({0D, 0D, 27900D}, {sell("所得税"), sell("住民税"), sell("実損益")})
        End Using
    End Sub

    ''' <summary>
    ''' A wrong code is refused and the trial state stays; キャンセル also ends the wait, here at the
    ''' main menu's start with more than 10 trades.
    ''' </summary>
    <Fact>
    Public Sub UnlockDialogRefusesAWrongCodeAndCancelEndsTheWait()
        Using ui As New Ui
            Dim info As frmSysInfo = ui.Open(Of frmSysInfo)()
            ui.OnForm = Sub(f)
                            If TypeOf f Is frmCodeChk Then
                                CType(f, frmCodeChk).txtCode.Text = "WRONG-CODE"
                                CType(f, frmCodeChk).btnOK.PerformClick()
                            End If
                        End Sub
            info.btn解除キー.PerformClick()
            Assert.Equal(2, Password_Chk)
            Assert.True(info.lbl試用版.Visible)
            Assert.False(Ui.Table("銘柄マスタ").Columns.Contains("銘柄名カナ"))
            info.Close()

            TradeTests.EnterTwelveTrades(ui)
            Password_Chk = 0
            ui.OnForm = Sub(f)
                            If TypeOf f Is frmCodeChk Then CType(f, frmCodeChk).btnCancel.PerformClick()
                        End Sub
            ui.Open(Of frmMain)()
            Assert.Equal(2, Password_Chk)
            Assert.Equal(2, FNC_試用モードチェック(False))
        End Using
    End Sub

End Class
