Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports GlobalDefinitions.Definitions
Imports MedicalSupport.Common.Base
Imports ResetDefaultAccount.Classes
Imports ResetDefaultAccount.Forms
Imports Xunit

' The tests share the program's connection and settings, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The wizard's jobs through the program's own classes, against the stand-in SQL Server that test.sh
''' starts on a fresh database at the port of this project's App.config.
''' </summary>
Public Class WizardTests
    ''' <summary>
    ''' Runs before every test, because xUnit builds a new instance of this class for each Fact, so
    ''' each test starts from a fresh InitializeSystem.
    ''' </summary>
    Public Sub New()
        CommonUtil.InitializeSystem()
    End Sub

    Private Shared Function Query(sql As String, ParamArray values As Object()) As DataTable
        Using cmd As New SqlCommand(sql, GdbCONN), adapter As New SqlDataAdapter(cmd)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim table As New DataTable
            adapter.Fill(table)
            Return table
        End Using
    End Function

    Private Shared Function Setting(name As String) As String
        ' Takes the first column of the first row, so a FieldName with no row leaves Rows empty
        ' and Rows(0) throws.
        Return CStr(Query("SELECT FieldValue FROM MM_GlobalSettings WHERE FieldName = @p0", name).Rows(0)(0))
    End Function

    Private Shared Sub StoreSetting(name As String, value As String)
        ' The name binds to @p0 in the WHERE clause and the value to @p1 in SET, so the argument
        ' order differs from the SQL's order.
        Query("UPDATE MM_GlobalSettings SET FieldValue = @p1 WHERE FieldName = @p0", name, value)
    End Sub

    ''' <summary>Runs the action, closing each message box that it shows, and returns their captions.</summary>
    Private Shared Function CloseMessageBoxes(action As Action) As List(Of String)
        Dim captions As New List(Of String)
        ' This is a Windows Forms timer, which ticks only while a message loop runs on this
        ' thread. A modal message box runs one, so Tick fires every 200 ms while the action is
        ' blocked inside the box.
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       ' Every open form is treated as a message box. ToArray
                                       ' copies the collection first, because closing a form
                                       ' removes it from OpenForms during the loop.
                                       For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                           captions.Add(box.Text)
                                           box.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return captions
    End Function

    ''' <summary>Runs Wizard03's own reset of the default accounts.</summary>
    Private Shared Function ResetAccount() As Boolean
        ' ResetAccount is not public, so it is reached through reflection. Invoke returns the
        ' Boolean boxed as an Object, which CBool unboxes.
        Using wizard As New Wizard03
            Return CBool(GetType(Wizard03).GetMethod("ResetAccount", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, Nothing))
        End Using
    End Function

    <Fact>
    Public Sub StartupInsertsDefaultSettingsThenReadsStoredOnes()
        ' With no stored rows, InitializeSystem has to insert the defaults. EquipNo_Auto is
        ' cleared first, so the later assertion shows that it was loaded again.
        Query("DELETE FROM MM_GlobalSettings")
        GLOBALSETTINGSInfo.EquipNo_Auto = False
        CommonUtil.InitializeSystem()

        Assert.NotEqual("0000", Setting("DeletePassword"))
        Assert.Equal("0000", LegacyDecrypter.Decrypt(Setting("DeletePassword")))
        Assert.Equal("True", Setting("EquipNo_Auto"))
        Assert.Equal("0000", GLOBALSETTINGSInfo.DeletePassword)
        Assert.True(GLOBALSETTINGSInfo.EquipNo_Auto)

        ' The second InitializeSystem must read these stored values back rather than overwrite
        ' them with defaults.
        StoreSetting("DeletePassword", LegacyDecrypter.Encrypt("Stored"))
        StoreSetting("EquipNo_Auto", "False")
        CommonUtil.InitializeSystem()

        Assert.Equal("Stored", GLOBALSETTINGSInfo.DeletePassword)
        Assert.False(GLOBALSETTINGSInfo.EquipNo_Auto)
    End Sub

    <Fact>
    Public Sub PasswordCheckAcceptsOnlyTheStoredPasswordExactly()
        StoreSetting("DeletePassword", LegacyDecrypter.Encrypt("Pass1"))
        ' A return of 0 means the settings were read again, so the cached password is now "Pass1".
        ' The checks then show the comparison is case-sensitive and that the default "0000" no
        ' longer passes.
        Assert.Equal(0, DbUtil.GetGlobalSettings_Get())

        Assert.True(CommonUtil.CheckSystemPassword("Pass1"))
        Assert.False(CommonUtil.CheckSystemPassword("pass1"))
        Assert.False(CommonUtil.CheckSystemPassword("0000"))
    End Sub

    <Fact>
    Public Sub ResetOverwritesExistingAccountsAndAddsMissingOnes()
        Query("DELETE FROM M_User")
        ' One existing row at UserCode 0 has every field changed, so the reset must overwrite it
        ' and also add codes 1 and 999.
        Assert.True(DbUtil.Insert_MUser(New UserCard With {.UserCode = 0, .UserName = "Changed", .LoginID = "changed",
            .DecodedPassword = "changed", .AuthorityCode = 5, .PostCode = 5, .Memo = "note", .Disabled = True}))

        Assert.True(ResetAccount())

        ' Each entry gives UserCode, UserName, LoginName, decoded password, AuthorityCode and
        ' PostCode, in UserCode order.
        Dim expected As Object()() = {
            New Object() {0, "管理者", "Administrator", "admin", 0, 1},
            New Object() {1, "ME機器管理者", "ME", "me", 0, 1},
            New Object() {999, "（システム）", "system", "system", 0, 0}}
        Dim rows As DataRowCollection = Query("SELECT * FROM M_User ORDER BY UserCode").Rows
        Assert.Equal(expected.Length, rows.Count)
        For i As Integer = 0 To expected.Length - 1
            Dim row As DataRow = rows(i)
            ' The stored password must not be plain text. It is decoded through UserCard's
            ' EncodedPassword before it is compared.
            Assert.NotEqual(expected(i)(3), row("Password"))
            Dim password As String = New UserCard With {.EncodedPassword = CStr(row("Password"))}.DecodedPassword
            Assert.Equal(expected(i), New Object() {CInt(row("UserCode")), CStr(row("UserName")), CStr(row("LoginName")), password,
                CInt(row("AuthorityCode")), CInt(row("PostCode"))})
            Assert.True(IsDBNull(row("Memo")))
            Assert.False(CBool(row("Disabled")))
        Next
    End Sub

    <Fact>
    Public Sub ResetReportsFailureWhenTheDatabaseDropsAnInsert()
        Query("DELETE FROM M_User")
        Assert.True(DbUtil.Insert_MUser(New UserCard With {.UserCode = 0, .UserName = "Changed", .LoginID = "changed",
            .DecodedPassword = "changed", .AuthorityCode = 5, .PostCode = 5}))
        ' A trigger that drops each insert, written for SQLite, on which the stand-in runs the SQL.
        Query("CREATE TRIGGER DropInsert BEFORE INSERT ON M_User BEGIN SELECT RAISE(IGNORE); END")
        Try
            ' On a thread of its own, so that an insert that repeats itself fails the wait instead of hanging.
            Dim insert As Task(Of Boolean) = Task.Run(Function() DbUtil.Insert_MUser(New UserCard With {.UserCode = 1,
                .UserName = "ME", .LoginID = "ME", .DecodedPassword = "me", .AuthorityCode = 0, .PostCode = 1}))
            ' Wait returns False after 10 seconds, failing the test instead of blocking it.
            Assert.True(insert.Wait(10000))
            Assert.False(insert.Result)

            Dim reset As Boolean = True
            ' The failed reset is expected to show two message boxes, both with this caption.
            Assert.Equal({"デフォルトアカウントのリセット", "デフォルトアカウントのリセット"}, CloseMessageBoxes(Sub() reset = ResetAccount()))
            Assert.False(reset)
        Finally
            ' Dropping the trigger in Finally lets inserts in later tests succeed even when an
            ' assertion above fails.
            Query("DROP TRIGGER DropInsert")
        End Try
        ' Only the original row is left, and its name is now 管理者. So the overwrite of the existing
        ' account went through while the inserts of the missing ones were dropped.
        Dim rows As DataRowCollection = Query("SELECT UserName FROM M_User").Rows
        Assert.Equal(1, rows.Count)
        Assert.Equal("管理者", CStr(rows(0)(0)))
    End Sub

    <Fact>
    Public Sub SettingThatIsNotBooleanIsLoggedReportedAndLeavesEquipNoAuto()
        ' This is the file that GlobalDefinitions.Error.AppendLogFile appends to. It is deleted
        ' first, so the final check sees only this test's entries.
        Dim log As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Error.log")
        File.Delete(log)
        StoreSetting("EquipNo_Auto", "Maybe")
        GLOBALSETTINGSInfo.EquipNo_Auto = True
        Try
            ' A FieldValue that does not parse as a Boolean makes the read return -1.
            Assert.Equal(-1, DbUtil.GetGlobalSettings_Get())
            Assert.Equal({"デフォルトアカウントのリセット"}, CloseMessageBoxes(AddressOf CommonUtil.InitializeSystem))
        Finally
            StoreSetting("EquipNo_Auto", "True")
        End Try

        ' The unparsable value left the True set before the call unchanged.
        Assert.True(GLOBALSETTINGSInfo.EquipNo_Auto)
        Assert.Contains("GetGlobalSettings_Get", File.ReadAllText(log))
    End Sub
End Class
