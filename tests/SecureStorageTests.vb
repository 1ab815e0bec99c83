Imports System.Diagnostics
Imports System.Linq
Imports System.Text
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

    ''' <summary>xdotool's output for the arguments, on the test's display.</summary>
    Private Shared Function Xdo(ByVal args As String) As String
        Return Output("xdotool", args)
    End Function

    ''' <summary>
    ''' The visible window (form or control) showing the text, as xdotool finds it (Mono stores the text's UTF-8
    ''' bytes as Latin-1 in WM_NAME, the name xdotool matches); waits for it unless wait is False.
    ''' </summary>
    Private Shared Function Find(ByVal text As String, Optional ByVal wait As Boolean = True) As String
        Dim name As String = Encoding.GetEncoding(28591).GetString(Encoding.UTF8.GetBytes(text))
        Return Xdo("search " & If(wait, "--sync ", "") & "--onlyvisible --name ""^" & name & "$""")
    End Function

    ''' <summary>SecureStorage.exe started from a copy of its build folder (made at the first start), with ConvertFlg and the log folder set in the copy's ini.</summary>
    Private Function StartCopy(ByVal convertFlg As String) As Process
        Dim app As String = mDir & "app" & Path.DirectorySeparatorChar
        Dim bin As String = Path.Combine(mRoot, "003_SecureStorage", "src", "bin", "Debug", "net48")
        If Not Directory.Exists(app) Then
            For Each f In Directory.GetFiles(bin, "*", SearchOption.AllDirectories)
                Dim copy As String = app & f.Substring(bin.Length + 1)
                Directory.CreateDirectory(Path.GetDirectoryName(copy))
                File.Copy(f, copy)
            Next
        End If
        iSetIni("SYSTEMINFO", "ConvertFlg", convertFlg, app & "SecureStorage.ini")
        iSetIni("SYSTEMINFO", "DefaultLogDir", app & "SecureLog\", app & "SecureStorage.ini")
        Dim psi As New ProcessStartInfo("mono", "SecureStorage.exe") With {.WorkingDirectory = app, .UseShellExecute = False, .RedirectStandardError = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    ''' <summary>
    ''' Answers the message box that is open or comes next with Return, and waits until it has closed (the next may
    ''' follow at once). Without a window manager the keys go to the window under the pointer: it is moved there first.
    ''' </summary>
    Private Shared Sub AnswerMessageBox(ByVal title As String)
        Dim box As String = Find(title)
        Xdo("mousemove --window " & box & " 5 5 key Return")
        Do While Find(title, False) = box
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>The program ends within 30 s with exit 0 and nothing on stderr.</summary>
    Private Shared Sub AssertEndsCleanly(ByVal p As Process, ByVal stderr As Task(Of String))
        Assert.True(p.WaitForExit(30000))
        ' Mono's X11 keyboard setup now and then warns that it could not set the X locale modifiers: not the program's.
        Assert.Equal("", stderr.Result.Replace("Could not set X locale modifiers" & vbLf, ""))
        Assert.Equal(0, p.ExitCode)
    End Sub

    <Fact>
    Public Sub ExitAfterMessageBoxesEndsTheProgramCleanly()
        Using p = StartCopy("1")
            Dim stderr = p.StandardError.ReadToEndAsync()
            Find("ユーザーID")
            ' Each empty login shows a message box, owned by the login form that stays hidden behind the main window.
            For i As Integer = 1 To 3
                Xdo("key Return")
                AnswerMessageBox("OK")
            Next
            Xdo("type admin")
            Xdo("key Tab")
            Xdo("type admin")
            Xdo("key Return")
            Xdo("mousemove --window " & Find("終了") & " 5 5 click 1")
            AssertEndsCleanly(p, stderr)
        End Using
    End Sub

    <Fact>
    Public Sub CancelAfterTheConversionsMessagesEndsTheProgramCleanly()
        ' A folder with a file but no SecureStorage.mdb.
        Dim old As String = mDir & "Secu2" & Path.DirectorySeparatorChar
        ' Whether the end trips on the message boxes depends on the order of the finalizers: five starts.
        For start As Integer = 1 To 5
            Using p = StartCopy("0")
                Dim stderr = p.StandardError.ReadToEndAsync()
                ' Return answers the first start's question Yes.
                AnswerMessageBox("SecureStorage")
                ' Message boxes owned by the conversion dialog: the empty path's, then the failed conversion's two.
                Xdo("mousemove --window " & Find("OK") & " 5 5 click 1")
                AnswerMessageBox("SecureStorage")
                Xdo("mousemove --window " & Find("データ移行") & " 50 50 type " & old)
                Xdo("mousemove --window " & Find("OK") & " 5 5 click 1")
                AnswerMessageBox("SecureStorage")
                AnswerMessageBox("SecureStorage")
                Xdo("mousemove --window " & Find("キャンセル") & " 5 5 click 1")
                Find("ユーザーID")
                Xdo("mousemove --window " & Find("キャンセル") & " 5 5 click 1")
                AssertEndsCleanly(p, stderr)
            End Using
        Next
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
