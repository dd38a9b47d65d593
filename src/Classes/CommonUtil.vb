' Starts the subsystem and offers small form and password helpers. InitializeSystem runs
' GetConfig, which calls Definitions_Load and RegInfo_Load, opens the shared connection through
' DbUtil and caches global settings. CheckSystemPassword later compares input against those cached
' settings.
Imports System.Windows.Forms
Imports GlobalDefinitions.Definitions

Namespace Classes
Public Class CommonUtil
    Public Shared Sub InitializeSystem()
        ' InitializeSystem returns normally either way, so its callers cannot tell from it that
        ' configuration failed.
        If (GetConfig() = False) Then
            MessageBox.Show("環境設定を取得することができませんでした。", Definitions.Constants.SUBSYSTEM_NAME,
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Public Shared Sub InitializeForm(ByVal f As Form, ByVal caption As String)
        ' Example: caption "Users" gives "Users - MEisterLE".
        f.Text = String.Format("{0} - {1}", caption, Definitions.Constants.SYSTEM_NAME)
    End Sub

    Private Shared Function GetConfig() As Boolean
        ' These run before DB_Connect, which builds its connection string from DBInfo.
        Call Definitions_Load()
        Call RegInfo_Load()

        ' DB_Connect already shows its own error box on failure, so a failed connect shows that
        ' box, this one, and then InitializeSystem's.
        If (DbUtil.DB_Connect() = -1) Then
            MessageBox.Show("データベースとの接続に失敗しました。", Definitions.Constants.SUBSYSTEM_NAME,
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        ' A failed settings read returns False too, so InitializeSystem reports it.
        If (DbUtil.GetGlobalSettings_Get() <> 0) Then
            Return False
        End If

        Return True
    End Function

    Public Shared Function CheckSystemPassword(password As String) As Boolean
        ' Exact, case-sensitive match against the value cached by GetGlobalSettings_Get; a Nothing
        ' password throws instead of returning False.
        If (password.Equals(GLOBALSETTINGSInfo.DeletePassword)) Then
            Return True
        End If

        Return False
    End Function


End Class
End Namespace
