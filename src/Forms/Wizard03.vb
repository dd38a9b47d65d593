' Final step of the reset wizard: as soon as it is shown, it rewrites the user records with codes
' 999, 0 and 1 through DbUtil.Update_MUser, reports success and closes itself. ResetAccount drives
' the three RestoreAccount functions and combines their results. Each of those functions shows its
' own numbered error message when it fails. FormClosed always reports OK to the caller, whether or
' not the reset succeeded.
Imports ResetDefaultAccount.Classes

Namespace Forms
Public Class Wizard03

#Region "コンストラクタ"
    Sub New()
        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で、初期化を追加します。
        CommonUtil.InitializeForm(Me, "デフォルトアカウントのリセット")

    End Sub
#End Region

#Region "フォームイベント"
    Private Sub Wizard03_Load(sender As Object, e As EventArgs) Handles Me.Load
    End Sub

    Private Sub Wizard03_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Lets the form finish painting before the blocking database work starts on the UI thread.
        Application.DoEvents()
        If ResetAccount() Then
            MessageBox.Show("デフォルトアカウントのリセットが完了しました。" & ControlChars.NewLine &
                            ControlChars.NewLine &
                            "他のアカウントをメンテナンスする場合は" & ControlChars.NewLine &
                            "デフォルトのアカウントでログインしてから操作してください。",
                            "デフォルトアカウントのリセット", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' The form closes whether or not the reset succeeded, because the restore functions have
        ' already reported any failure.
        Me.Close()
    End Sub

    Private Sub Wizard03_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.DialogResult = DialogResult.OK
    End Sub
#End Region

#Region "内部関数"
    ''' <summary>
    ''' 管理者アカウントを復元する
    ''' </summary>
    Private Function RestoreAccount_0() As Boolean
        ' Writes the fixed record for user code 0. On failure, the cursor is restored before the
        ' error box is shown.
        If DbUtil.Update_MUser(New UserCard With {
            .UserCode = 0,
            .UserName = "管理者",
            .LoginID = "Administrator",
            .DecodedPassword = "admin",
            .AuthorityCode = 0,
            .PostCode = 1,
            .Memo = String.Empty
        }) = False Then
            Threading.Thread.Sleep(1000)
            Cursor.Current = Cursors.Default
            MessageBox.Show("デフォルトアカウントを初期化できませんでした。(0)", "デフォルトアカウントのリセット", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' ME機器管理者アカウントを復元する
    ''' </summary>
    Private Function RestoreAccount_1() As Boolean
        ' Follows the same pattern for user code 1, and the number in the error text identifies
        ' which record failed.
        If DbUtil.Update_MUser(New UserCard With {
            .UserCode = 1,
            .UserName = "ME機器管理者",
            .LoginID = "ME",
            .DecodedPassword = "me",
            .AuthorityCode = 0,
            .PostCode = 1,
            .Memo = String.Empty
        }) = False Then
            Threading.Thread.Sleep(1000)
            Cursor.Current = Cursors.Default
            MessageBox.Show("デフォルトアカウントを初期化できませんでした。(1)", "デフォルトアカウントのリセット", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' システムアカウントを復元する
    ''' </summary>
    Private Function RestoreAccount_999() As Boolean
        ' User code 999 differs from the other two records by using PostCode 0 instead of 1.
        If DbUtil.Update_MUser(New UserCard With {
            .UserCode = 999,
            .UserName = "（システム）",
            .LoginID = "system",
            .DecodedPassword = "system",
            .AuthorityCode = 0,
            .PostCode = 0,
            .Memo = String.Empty
        }) = False Then
            Threading.Thread.Sleep(1000)
            Cursor.Current = Cursors.Default
            MessageBox.Show("デフォルトアカウントを初期化できませんでした。(999)", "デフォルトアカウントのリセット", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' デフォルトのアカウントパスワードにリセットする
    ''' </summary>
    Private Function ResetAccount() As Boolean

        ' The pauses around the updates keep the wait cursor visible for at least two seconds,
        ' even when the writes finish instantly.
        Cursor.Current = Cursors.WaitCursor
        Threading.Thread.Sleep(1000)

        ' And does not short-circuit, so all three writes are attempted and the result is True
        ' only if every one succeeded. For example, a failure on 999 still attempts 0 and 1.
        Dim result As Boolean = RestoreAccount_999() And RestoreAccount_0() And RestoreAccount_1()

        Threading.Thread.Sleep(1000)
        Cursor.Current = Cursors.Default
        Return result

    End Function
#End Region

End Class
End Namespace
