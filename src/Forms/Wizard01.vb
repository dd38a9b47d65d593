' Opening step of a wizard. Once shown, the form initializes the system, then opens Wizard02 as a
' modal dialog and either closes or reappears depending on how that dialog ends.
Option Strict On
Option Explicit On

Imports ResetDefaultAccount.Classes

Namespace Forms
Public Class Wizard01
    Inherits System.Windows.Forms.Form

    Public Sub New()

        ' この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        ResetDefaultAccount.Classes.CommonUtil.InitializeForm(Me, "デフォルトアカウントのリセット")

    End Sub

    Private Sub Wizard01_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Wizard01_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' This runs in Shown rather than Load, so the window is already visible while
        ' InitializeSystem works under the wait cursor.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ResetDefaultAccount.Classes.CommonUtil.InitializeSystem()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click

        Using WinWizard02 As New Wizard02

            Me.Hide()
            ' Abort and OK both close this form, while Cancel or any other result shows it again;
            ' Using disposes Wizard02 in every case.
            Select Case WinWizard02.ShowDialog()
                Case System.Windows.Forms.DialogResult.Abort
                    Me.Close()
                Case System.Windows.Forms.DialogResult.Cancel
                    Me.Show()
                Case System.Windows.Forms.DialogResult.OK
                    Me.Close()
                Case Else
                    Me.Show()
            End Select

        End Using

    End Sub
End Class
End Namespace
