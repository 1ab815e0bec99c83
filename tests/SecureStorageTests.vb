Imports System.Diagnostics
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports SecureStorage

''' <summary>
''' SecureStorage on a copy of its shipped ini and database (made from SecureStorage.sql) in a temporary
''' application folder: login through frmLogin, and the settings Main reads from the ini.
''' </summary>
Public Class SecureStorageTests
    Implements IDisposable

    Private ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & Path.DirectorySeparatorChar

    Public Sub New()
        Dim src As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(src, "SecureStorageSuite.sln"))
            src = Path.GetDirectoryName(src.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        src = Path.Combine(src, "003_SecureStorage", "src")
        Directory.CreateDirectory(mDir & "Secu2")
        File.Copy(Path.Combine(src, "SecureStorage.ini"), mDir & "SecureStorage.ini")
        Sql(".read '" & Path.Combine(src, "SecureStorage.sql") & "'")
        File.WriteAllText(mDir & "Secu2/E_Locker.exe.config", "<configuration/>")
        ' What subGetSystemInfo sets from the ini beside the exe (under the test host that is the SDK's folder).
        tSysInfo.AppPath = mDir
        tSysInfo.DefaultLogDir = mDir
        tSysInfo.LogPtnCnt = 2
        tSysInfo.LogPtn = {New LOGDISP With {.STime = "06:00", .ETime = "22:00", .Color = "&H000000"},
                           New LOGDISP With {.STime = "22:00", .ETime = "06:00", .Color = "&HFF0000"}}
    End Sub

    Private Sub Sql(ByVal command As String)
        Process.Start(New ProcessStartInfo("sqlite3", """" & mDir & "SecureStorage.mdb"" """ & command & """") With {.UseShellExecute = False}).WaitForExit()
    End Sub

    ''' <summary>Clicks the button; a message box it shows is closed, and its text returned (Nothing if none).</summary>
    Private Function ClickAndCloseMessage(ByVal button As Button) As String
        Dim text As String = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           text = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                           f.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
            t.Start()
            button.PerformClick()
        End Using
        Return text
    End Function

    <Theory>
    <InlineData("admin", "admin", 0)>
    <InlineData("user1", "pass1", 1)>
    Public Sub LoginOpensMainWindowWithTheUsersAuthority(ByVal id As String, ByVal pw As String, ByVal auth As Short)
        Sql("INSERT INTO CERTIFICATE (USERID, PASSWD, AUTH, USERNM) VALUES ('user1', 'pass1', 1, '一般')")
        Dim login As New frmLogin
        login.Show()
        login.txtUserId.Text = id
        login.txtPassword.Text = pw
        Assert.Null(ClickAndCloseMessage(login.btnLogin))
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
        Assert.Equal(message, ClickAndCloseMessage(login.btnLogin))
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

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mDir, True)
    End Sub

End Class
