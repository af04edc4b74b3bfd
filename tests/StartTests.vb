''' <summary>The program's start at its main menu, on a fresh data file.</summary>
Public Class StartTests

    ''' <summary>Each menu button opens its screen, which loads the shipped rows without an error.</summary>
    <Fact>
    Public Sub EachMenuButtonOpensItsScreen()
        ' Clicks each menu button except 終了, pumping messages after each so its screen opens. The
        ' loop casts every control on the menu to Button.
        Using ui As New Ui
            Dim menu As frmMain = ui.Open(Of frmMain)()
            Dim captions As New List(Of String)
            For Each btn As Button In menu.Controls
                If btn.Text <> "終了" Then
                    btn.PerformClick()
                    Ui.Pump()
                    captions.Add(btn.Text)
                End If
            Next

            ' Open forms are keyed by caption, so each button's text must match the caption of the
            ' screen it opens. The shipped rows are then read from those screens.
            Dim opened As New Dictionary(Of String, Form)
            For Each f As Form In Application.OpenForms
                opened(f.Text) = f
            Next
            For Each caption As String In captions
                Assert.True(opened.ContainsKey(caption), caption)
            Next
            ' No message box or error arises while every screen loads.
            Assert.Empty(ui.Messages)
            Assert.Empty(ui.Errors)
            Assert.Equal(5, CType(opened("銘柄マスタ"), frmMeigaraSet).BindingContext(CType(opened("銘柄マスタ"), frmMeigaraSet).dbgJouZei.DataSource, "銘柄マスタ").Count)
            Assert.Equal("所得税", CType(opened("譲渡税率設定"), frmJouZeiSet).dbgJouZei(0, 1))
            Assert.Equal(5.0F, CType(opened("配当金税率設定"), frmHaiZeiSet).dbgJouZei(1, 3))
            Assert.True(CType(opened("システム情報"), frmSysInfo).chk譲渡税.Checked)
            Assert.False(CType(opened("システム情報"), frmSysInfo).chk訂正可否.Checked)
        End Using
    End Sub

End Class
