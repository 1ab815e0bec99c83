Imports System.Linq
Imports System.Windows.Forms
Imports SecureStorage

''' <summary>
''' Login through frmLogin, and the settings Main reads from the ini.
''' </summary>
Public Class SecureStorageTests
    Inherits AppFolderTest

    <Theory>
    <InlineData("admin", "admin", 0)>
    <InlineData("user1", "pass1", 1)>
    Public Sub LoginOpensMainWindowWithTheUsersAuthority(ByVal id As String, ByVal pw As String, ByVal auth As Short)
        Sql("INSERT INTO CERTIFICATE (USERID, PASSWD, AUTH, USERNM) VALUES ('user1', 'pass1', 1, '一般')")
        Dim login As New frmLogin
        login.Show()
        login.txtUserId.Text = id
        login.txtPassword.Text = pw
        Assert.Empty(Answer(login.btnLogin))
        Dim main As frmMain = Application.OpenForms.OfType(Of frmMain)().Single()
        Try
            Assert.False(login.Visible)
            Assert.Equal(auth, iAuth)
            Assert.Equal(auth = 0, main.tabControl.TabPages(4).Enabled)
            Assert.Equal("admin", main.dgv_SET(1, 0).Value)
        Finally
            main.Dispose()
            login.Dispose()
        End Try
    End Sub

    <Theory>
    <InlineData("admin", "wrong", "ユーザーIDまたはパスワードが正しくありません。")>
    <InlineData("", "admin", "ユーザーIDを入力してください。")>
    Public Sub LoginIsRefusedWithAMessage(ByVal id As String, ByVal pw As String, ByVal message As String)
        Dim login As New frmLogin
        login.Show()
        login.txtUserId.Text = id
        login.txtPassword.Text = pw
        Assert.Equal({message}, Answer(login.btnLogin))
        Assert.True(login.Visible)
        Assert.Empty(Application.OpenForms.OfType(Of frmMain)())
        login.Dispose()
    End Sub

    <Fact>
    Public Sub MainReadsItsSettingsFromTheIniAndNoWritesConvertFlg()
        Dim ini As String = mDir & "SecureStorage.ini"
        Assert.Equal("0", stGetIni("SYSTEMINFO", "DoLogin", ini, "1"))
        Assert.Equal("0", stGetIni("SYSTEMINFO", "ConvertFlg", ini, "1"))
        Assert.Equal("dflt", stGetIni("SYSTEMINFO", "NoSuchKey", ini, "dflt"))
        ' Main's answer No to the old-version question
        Assert.Equal(1, iSetIni("SYSTEMINFO", "ConvertFlg", "1", ini))
        Assert.Equal("1", stGetIni("SYSTEMINFO", "ConvertFlg", ini, "0"))
        Assert.Equal("06:00", stGetIni("LOGPTN01", "STime", ini, ""))
    End Sub

End Class
