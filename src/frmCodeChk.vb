''' <summary>
''' The unlock-code dialog. Its callers show it modeless and wait until Password_Chk is nonzero:
''' 1 when FNC_試用モード解除判定 accepts the typed code, 2 when it refuses it, on キャンセル and when
''' the window is closed.
''' </summary>
Public Class frmCodeChk
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtCode As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()

        Dim lbl As New System.Windows.Forms.Label
        lbl.Text = "解除キーを入力してください。"
        lbl.Location = New System.Drawing.Point(8, 8)
        lbl.Size = New System.Drawing.Size(256, 16)

        Me.txtCode = New System.Windows.Forms.TextBox
        Me.txtCode.Location = New System.Drawing.Point(8, 32)
        Me.txtCode.Size = New System.Drawing.Size(256, 19)

        Me.btnOK = New System.Windows.Forms.Button
        Me.btnOK.Text = "OK"
        Me.btnOK.Location = New System.Drawing.Point(112, 64)

        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.Location = New System.Drawing.Point(192, 64)

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lbl, Me.txtCode, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.KeyPreview = True
        Me.ClientSize = New System.Drawing.Size(272, 96)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "解除キー"

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If FNC_試用モード解除判定(txtCode.Text) Then
            Password_Chk = 1
        Else
            Password_Chk = 2
        End If
        Me.Close()

    End Sub

    Private Sub frmCodeChk_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Its callers pump Application.DoEvents, which under Mono passes no key to AcceptButton or CancelButton.
        If e.KeyCode = Keys.Enter Then btnOK.PerformClick()
        If e.KeyCode = Keys.Escape Then btnCancel.PerformClick()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.Close()

    End Sub

    Private Sub frmCodeChk_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        ' キャンセルや閉じるボタンでも待ち合わせを終わらせる
        If Password_Chk = 0 Then Password_Chk = 2

    End Sub

End Class
