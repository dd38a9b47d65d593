' Owns the work on the shared SqlConnection GdbCONN. DB_Connect builds a connection string from
' DBInfo and opens it. GetGlobalSettings_Get reads MM_GlobalSettings into GLOBALSETTINGSInfo and
' inserts defaults for missing rows. Insert_MUser and Update_MUser write one M_User row through
' named parameters. DB_Connect must run first, since the other methods use GdbCONN without
' creating it, and only GetGlobalSettings_Get reopens a closed connection. Errors during execution
' come back as return codes, log entries or message boxes rather than exceptions.
Imports System.Text
Imports System.Reflection
Imports System.Windows.Forms
Imports GlobalDefinitions.Definitions

Imports System.Data.SqlClient


Namespace Classes
Public Class DbUtil

    'DB間のコネクションを開く
    Public Shared Function DB_Connect() As Integer

        Dim strConnectionString As String

        ' SQL authentication puts DBInfo.UID and DBInfo.PWD in the string; any other mode uses a
        ' trusted connection under the current Windows user name.
        If (DBInfo.AuthorizationMode = AuthoMode.SQlAuthorMode) Then
            'SQlモードの設定
            strConnectionString = "Data Source=" & DBInfo.Server &
                    ";Initial Catalog=" & DBInfo.DataBase &
                    ";Persist Security Info=True;User ID=" & DBInfo.UID &
                    ";Password=" & DBInfo.PWD
        Else
            'WindowsNTモードの設定
            strConnectionString = "SERVER=" & DBInfo.Server &
                    ";DATABASE=" & DBInfo.DataBase &
                    ";UID=" & Environment.UserName &
                    ";APP=MicrosoftR WindowsR Operating System;Trusted_Connection=Yes;"
        End If

        ' Each call replaces GdbCONN with a new object, and DB_Close closes whichever object is
        ' current.
        GdbCONN = New SqlConnection(strConnectionString)

        Try
            GdbCONN.Open()
            ' 0 means the connection opened; -1 means Open threw, after the message box below has
            ' been shown.
            Return 0
        Catch ex As Exception
            Call MessageBox.Show("データベースに接続できません。",
                                "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return -1
        End Try
    End Function

    'DB間のコネクションを閉じる
    Public Shared Sub DB_Close()
        '接続を閉じる
        Try
            ' Any exception here is swallowed, including the one raised when GdbCONN is Nothing,
            ' so DB_Close does not throw.
            GdbCONN.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function GenerateConnection() As Boolean
        GdbCONN = New SqlConnection
        Return True
    End Function


    '******************************************************************************
    '機能　：環境設定テーブルの内容をメモリに補う
    '戻り値：0:成功、負数:失敗
    '******************************************************************************
    Public Shared Function GetGlobalSettings_Get() As Integer

        ' Declared outside the Try so the Finally block can dispose whichever of them were
        ' assigned; they stay Nothing if the failure comes before assignment.
        Dim CMND As SqlCommand
        Dim ADP As SqlDataAdapter
        Dim DT As DataTable

        Try
            '接続されていない場合は、接続する
            If (GdbCONN.State <> ConnectionState.Open) Then
                ' Reopens the shared connection if it was closed, for example by DB_Close after
                ' DB_Connect.
                GdbCONN.Open()
            End If

            '環境設定
            Dim sql As String = "SELECT FieldName, FieldValue FROM MM_GlobalSettings" &
                        " WHERE FieldName = 'DeletePassword'"

            CMND = New SqlCommand
            CMND.CommandType = CommandType.Text
            CMND.CommandText = sql
            CMND.Connection = GdbCONN

            ADP = New SqlDataAdapter(CMND)
            DT = New DataTable

            'データリーダーオブジェクト生成
            ADP.Fill(DT)

            'データの取得
            If DT.Rows.Count > 0 Then
                ' Only the first matching row is used; its FieldValue goes through
                ' LegacyDecrypter.Decrypt before caching, and any further rows are ignored.
                GLOBALSETTINGSInfo.DeletePassword = MedicalSupport.Common.Base.LegacyDecrypter.Decrypt(CStr(DT.Rows.Item(0)("FieldValue")))
            Else
                '該当項目がない場合は、初期値で登録する
                sql = "INSERT INTO MM_GlobalSettings (FieldName, FieldValue) VALUES (" &
                    "'DeletePassword', '" & MedicalSupport.Common.Base.LegacyDecrypter.Encrypt("0000") & "')"

                CMND = New SqlCommand
                CMND.CommandType = CommandType.Text
                CMND.CommandText = sql
                CMND.Connection = GdbCONN

                ' Runs on GdbCONN with no transaction; if it throws, DeletePassword is left
                ' unchanged and the method returns -2 or -1.
                Call CMND.ExecuteNonQuery()

                GLOBALSETTINGSInfo.DeletePassword = "0000"
            End If

            '機器番号自動獲得
            sql = "SELECT FieldName, FieldValue FROM MM_GlobalSettings" &
                " WHERE FieldName = 'EquipNo_Auto'"

            '初期化
            CMND = New SqlCommand
            CMND.CommandType = CommandType.Text
            CMND.CommandText = sql
            CMND.Connection = GdbCONN

            ADP = New SqlDataAdapter(CMND)
            DT = New DataTable

            'データリーダーオブジェクト生成
            ADP.Fill(DT)

            If DT.Rows.Count > 0 Then
                ' CBool accepts text such as "True" or "False", or numeric text where nonzero
                ' means True. Other text or DBNull throws InvalidCastException, which the catch
                ' below turns into -1.
                GLOBALSETTINGSInfo.EquipNo_Auto = CBool(DT.Rows.Item(0)("FieldValue"))
            Else
                '該当項目がない場合は、初期値で登録する
                sql = "INSERT INTO MM_GlobalSettings (FieldName, FieldValue) VALUES (" &
                    "'EquipNo_Auto', 'True')"

                CMND = New SqlCommand
                CMND.CommandType = CommandType.Text
                CMND.CommandText = sql
                CMND.Connection = GdbCONN

                Call CMND.ExecuteNonQuery()

                GLOBALSETTINGSInfo.EquipNo_Auto = True
            End If

            ' Returns 0 on success, -2 for a SqlException and -1 for anything else. Each failure
            ' is logged through AppendLogFile under this method's name.
            Return 0
        Catch sqlEx As SqlException
            ' SQL関連処理
            Call GlobalDefinitions.[Error].AppendLogFile(System.Reflection.MethodBase.GetCurrentMethod().Name & " (SQLError)",
                Err.Number, Err.Description, sqlEx.StackTrace)
            Return -2
        Catch ex As Exception
            ' その他処理
            Call GlobalDefinitions.[Error].AppendLogFile(System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number, Err.Description, ex.StackTrace)
            Return -1
        Finally
            ' Runs on every exit path, including the Return statements in the Try and Catch
            ' blocks.
            If Not IsNothing(DT) Then
                DT.Dispose()
                DT = Nothing
            End If

            If Not IsNothing(ADP) Then
                ADP.Dispose()
                ADP = Nothing
            End If

            If Not IsNothing(CMND) Then
                CMND.Dispose()
                CMND = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Inserts one M_User row from a UserCard, storing Password exactly as EncodedPassword provides
    ''' it.
    ''' </summary>
    Public Shared Function Insert_MUser(mu As UserCard) As Boolean

        Dim sb As New StringBuilder
        sb.Length = 0

        ' The parameters below are added in a different order from these columns, which works
        ' because SqlClient binds them by name.
        sb.AppendLine("INSERT INTO")
        sb.AppendLine("  M_User")
        sb.AppendLine("(")
        sb.AppendLine("    UserCode")
        sb.AppendLine("  , UserName")
        sb.AppendLine("  , LoginName")
        sb.AppendLine("  , Password")
        sb.AppendLine("  , AuthorityCode")
        sb.AppendLine("  , PostCode")
        sb.AppendLine("  , Memo")
        sb.AppendLine("  , Disabled")
        sb.AppendLine(") VALUES (")
        sb.AppendLine("    @UserCode")
        sb.AppendLine("  , @UserName")
        sb.AppendLine("  , @LoginName")
        sb.AppendLine("  , @Password")
        sb.AppendLine("  , @AuthorityCode")
        sb.AppendLine("  , @PostCode")
        sb.AppendLine("  , @Memo")
        sb.AppendLine("  , @Disabled")
        sb.AppendLine(")")


        ' Unlike GetGlobalSettings_Get, this does not reopen a closed connection. A closed GdbCONN
        ' makes ExecuteNonQuery throw, and the catch below shows the message.
        Using cmd As New SqlCommand(sb.ToString(), GdbCONN)
            ' ユーザーの追加処理
            cmd.Parameters.AddWithValue("@UserName", mu.UserName)
            cmd.Parameters.AddWithValue("@LoginName", mu.LoginID)
            cmd.Parameters.AddWithValue("@Password", mu.EncodedPassword)
            cmd.Parameters.AddWithValue("@UserCode", mu.UserCode)
            cmd.Parameters.AddWithValue("@AuthorityCode", mu.AuthorityCode)
            cmd.Parameters.AddWithValue("@PostCode", mu.PostCode)

            ' Both Nothing and an empty Memo become SQL NULL, so an empty string is never stored.
            If String.IsNullOrEmpty(mu.Memo) Then
                cmd.Parameters.AddWithValue("@Memo", DBNull.Value)
            Else
                cmd.Parameters.AddWithValue("@Memo", mu.Memo)
            End If

            cmd.Parameters.AddWithValue("@Disabled", mu.Disabled)

            Try
                ' Returns True only for exactly one inserted row; any SQL error lands in the
                ' Catch, which shows ex.Message and returns False.
                If cmd.ExecuteNonQuery() = 1 Then
                    Return True
                End If

                Return False
            Catch ex As Exception
                MessageBox.Show(ex.Message, Definitions.Constants.SUBSYSTEM_NAME,
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Using

    End Function

    ''' <summary>
    ''' Works as an upsert: it updates the row whose UserCode matches and falls back to Insert_MUser
    ''' when the update does not report exactly one row.
    ''' </summary>
    Public Shared Function Update_MUser(mu As UserCard) As Boolean

        Dim sb As New StringBuilder
        sb.Length = 0

        sb.AppendLine("UPDATE")
        sb.AppendLine("  M_User")
        sb.AppendLine("SET")
        sb.AppendLine("  UserName = @UserName")
        sb.AppendLine(", LoginName = @LoginName")
        sb.AppendLine(", Password = @Password")
        sb.AppendLine(", AuthorityCode = @AuthorityCode")
        sb.AppendLine(", PostCode = @PostCode")
        sb.AppendLine(", Memo = @Memo")
        sb.AppendLine(", Disabled = @Disabled")
        sb.AppendLine("WHERE")
        sb.AppendLine("  UserCode = @UserCode")

        Using cmd As New SqlCommand(sb.ToString(), GdbCONN)
            ' ユーザーの更新処理
            cmd.Parameters.AddWithValue("@UserName", mu.UserName)
            cmd.Parameters.AddWithValue("@LoginName", mu.LoginID)
            cmd.Parameters.AddWithValue("@Password", mu.EncodedPassword)
            cmd.Parameters.AddWithValue("@UserCode", mu.UserCode)
            cmd.Parameters.AddWithValue("@AuthorityCode", mu.AuthorityCode)
            cmd.Parameters.AddWithValue("@PostCode", mu.PostCode)

            If String.IsNullOrEmpty(mu.Memo) Then
                cmd.Parameters.AddWithValue("@Memo", DBNull.Value)
            Else
                cmd.Parameters.AddWithValue("@Memo", mu.Memo)
            End If

            cmd.Parameters.AddWithValue("@Disabled", mu.Disabled)

            Try
                ' Example: an unknown UserCode updates 0 rows, so control reaches the Insert_MUser
                ' call below. If several rows matched, the count is also not 1 and an insert is
                ' attempted.
                If cmd.ExecuteNonQuery() = 1 Then
                    Return True
                End If

                ' Insert_MUser handles its own errors by showing a message box and returning
                ' False, so its result is passed straight back.
                Return Insert_MUser(mu)
            Catch ex As Exception
                MessageBox.Show(ex.Message, Definitions.Constants.SUBSYSTEM_NAME,
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Using

    End Function

End Class
End Namespace
