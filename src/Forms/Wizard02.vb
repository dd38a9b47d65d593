' Second step of the reset wizard: it asks for the system password and, once that matches, hides
' itself and runs Wizard03 as a modal dialog. The _dlgRet field carries the outcome from the
' button handlers through FormClosing to FormClosed, which copies it into DialogResult. It stays
' Abort until Next completes or Back is pressed.
Imports ResetDefaultAccount.Classes

Namespace Forms
Public Class Wizard02

#Region "スコープレベル変数"
    Private _dlgRet As DialogResult
#End Region

#Region "コンストラクタ"
    Sub New()
        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で、初期化を追加します。
        CommonUtil.InitializeForm(Me, "デフォルトアカウントのリセット")
        ' Abort marks the wizard as unfinished, so a close by any other route, such as the
        ' title-bar button, triggers the confirmation in FormClosing.
        _dlgRet = DialogResult.Abort

    End Sub
#End Region

#Region "フォームイベント"
    Private Sub Wizard02_Load(sender As Object, e As EventArgs) Handles Me.Load
    End Sub

    Private Sub Wizard02_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        txtPassword.Focus()
    End Sub

    Private Sub Wizard02_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Back and a completed Next set _dlgRet before closing, so only an unfinished close asks
        ' the user to confirm.
        If _dlgRet = DialogResult.Abort Then
            Dim dlgRet As DialogResult = MessageBox.Show("処理はまだ完了していません。" & ControlChars.NewLine &
                        "このままウィザードを終了してもよろしいですか？", "デフォルトアカウントのリセット", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
            If dlgRet <> DialogResult.OK Then
                e.Cancel = True
                Return
            End If
            _dlgRet = DialogResult.Abort
        End If
    End Sub

    Private Sub Wizard02_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Setting DialogResult here, rather than in each handler, means the caller gets the
        ' recorded outcome however the form was closed.
        Me.DialogResult = _dlgRet
    End Sub
#End Region

#Region "ボタンイベント"
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        ' On a mismatch, the text is selected and focused so the user can retype it at once.
        If CommonUtil.CheckSystemPassword(txtPassword.Text) = False Then
            MessageBox.Show("システムパスワードが一致しません。", "MEisterLE", System.Windows.Forms.MessageBoxButtons.OK)
            txtPassword.SelectAll()
            txtPassword.Focus()
            Return
        End If

        Using dlg As New Wizard03()
            Me.Hide()
            If dlg.ShowDialog() <> DialogResult.OK Then
                Return
            End If

            ' OK is recorded before Close so that FormClosing lets the form close without a
            ' prompt.
            _dlgRet = DialogResult.OK
            Me.Close()
        End Using

    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        ' Cancel is recorded so the caller can tell stepping back apart from abandoning the
        ' wizard.
        _dlgRet = DialogResult.Cancel
        Me.Close()

    End Sub

#End Region

End Class
End Namespace
