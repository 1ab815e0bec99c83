Imports System.Linq
Imports System.Windows.Forms
Imports SecureStorage

''' <summary>
''' The Clock tab's locker list, the Settings tab's jobs and frmConvert, each through its controls, then the
''' rules and error paths they rest on.
''' </summary>
Public Class SettingsJobsTests
    Inherits AppFolderTest

    Private ReadOnly mIni As String = mDir & "SecureStorage.ini"

    <Fact>
    Public Sub ClockTabListsEachLockerWithItsLastSyncTime()
        Dim main = NewMain(4)
        Sql("INSERT INTO DOORS (DOORNO,DOORTYPE,BOARDNO,NOTES,SYNCTIME) VALUES (1,0,'B0001','1階','2024/03/05 14:07:09'),(2,1,'B0002',NULL,NULL)")
        main.tabControl.SelectedIndex = 3
        ' Each row's cells 0 to 3 are joined with "|", and a null cell joins as empty, so door 2
        ' reads "2||B0002|". The notes come before the board number, unlike the insert's column
        ' order.
        Assert.Equal({"1|1階|B0001|2024/03/05 14:07:09", "2||B0002|"},
                     main.dgv_TS.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", Enumerable.Range(0, 4).Select(Function(c) r.Cells(c).Value))))
    End Sub

    <Fact>
    Public Sub AdministratorAccountsAreAddedEditedAndDeleted()
        Dim main = NewMain(4)
        With main.dgv_SET
            ' Row 1 takes the new account: user ID, password, confirmation and user name go in
            ' columns 1 to 4.
            .Item(1, 1).Value = "suzuki" : .Item(2, 1).Value = "pw3" : .Item(3, 1).Value = "pw3" : .Item(4, 1).Value = "鈴木"
            ' Renames the existing account's user name in column 4, so the update has to save a
            ' changed row as well as the new one.
            .Item(4, 0).Value = "主管理者"
            ' Choose picks list index 1 in column 5 of row 1. The check below shows row 0's
            ' authority 0 as 管理者 and row 1's as 一般利用者, and the query saves it as AUTH 1.
            Choose(main.dgv_SET, 5, 1, 1)
            Assert.Equal({"管理者", "一般利用者"}, { .Item(5, 0).FormattedValue, .Item(5, 1).FormattedValue})
            ' The update first asks for confirmation, then reports success, and both boxes are
            ' answered.
            Assert.Equal({"管理者情報を変更しますか？", "管理者情報を変更しました。"}, Answer(main.btnUpdCertificate_Set))
            ' Both rows are saved: admin keeps its password and AUTH 0 under the new name, and
            ' suzuki gets AUTH 1.
            Assert.Equal("admin|admin|0|主管理者;suzuki|pw3|1|鈴木", Query("SELECT * FROM CERTIFICATE ORDER BY USERID"))
            ' Column 6 holds each row's change mark, and a successful update clears it. A failed
            ' update leaves "U" there, as the rollback test shows.
            Assert.Equal({"", ""}, { .Item(6, 0).Value, .Item(6, 1).Value})
            ' A click on column 0 of row 1 deletes the account. The question names the ID in
            ' brackets after full-width spaces and a line break, then the deletion is confirmed.
            Assert.Equal({"ユーザーID:　　　　　　[suzuki]" & vbNewLine & "の管理者情報を削除しますか？", "管理者情報を削除しました。"}, Answer(Sub() ClickCell(main.dgv_SET, 0, 1)))
            Assert.Equal("admin", Query("SELECT USERID FROM CERTIFICATE"))
            ' The grid is back to two rows, the same shape as when the form opened with one
            ' account.
            Assert.Equal(2, .RowCount)
        End With
    End Sub

    <Theory>
    <InlineData("DoLogin", "1")>
    <InlineData("DefaultLogDir", "log")>
    <InlineData("DataType", "2")>
    <InlineData("SSFCFlg", "1")>
    Public Sub SettingsAreWrittenToTheIni(ByVal key As String, ByVal value As String)
        ' The log folder value becomes an absolute path under mDir and is created, because a
        ' folder that does not exist is refused.
        If key = "DefaultLogDir" Then value = mDir & value : Directory.CreateDirectory(value)
        ' Without this, the SSFCFlg case would be refused by the rule checked in the next test.
        tSysInfo.DataType = 1 ' SSFC may be turned on only with the ID operation type
        ' The current folder is kept so the Finally can restore it.
        Dim main = NewMain(4), cwd = Environment.CurrentDirectory
        ' After writing, the program reloads its settings from the ini beside the exe: here the test host's,
        ' which has none, so it makes the default log folder C:\SecureLog\ under the current folder (a name
        ' with backslashes, which only libc's rmdir takes as it is).
        Environment.CurrentDirectory = mDir
        Try
            Dim messages = Answer(Sub() Change(main, key, value).PerformClick())
            ' Two messages are expected: a confirmation, then the result ending in 設定を変更しました。
            Assert.Equal(2, messages.Count)
            Assert.EndsWith("設定を変更しました。", messages(1))
        Finally
            Environment.CurrentDirectory = cwd
            ' Removes the folder the reload made under mDir. rmdir removes only an empty folder,
            ' and its result is ignored, so the cleanup never fails the test.
            rmdir(mDir & "C:\SecureLog\")
        End Try
        ' The value is read from the test folder's ini after the folder is restored. DataType is
        ' stored as the combo's list index written as a string.
        Assert.Equal(value, stGetIni("SYSTEMINFO", key, mIni))
    End Sub

    ''' <summary>
    ''' P/Invoke into the C library; it returns 0 on success and -1 on failure.
    ''' </summary>
    Private Declare Function rmdir Lib "libc" (ByVal path As String) As Integer

    ''' <summary>Sets the setting's control to the value and returns its 変更 button.</summary>
    Private Function Change(ByVal main As frmMain, ByVal key As String, ByVal value As String) As Button
        ' Each key has its own control and its own 変更 button. Any key other than the first three
        ' falls to the SSFC radio pair.
        Select Case key
            Case "DoLogin"
                ' "1" checks the radio button for 1, and any other value checks the one for 0.
                If value = "1" Then main.rbtnDoLogin1_Set.Checked = True Else main.rbtnDoLogin0_Set.Checked = True
                Return main.btnUpdDoLogin_Set
            Case "DefaultLogDir"
                main.txtDefaultLogDir_Set.Text = value
                Return main.btnUpdDefaultLogDir_Set
            Case "DataType"
                ' The value is used as the list index, so "2" selects the third entry.
                main.cmbDataType_Set.SelectedIndex = CInt(value)
                Return main.btnUpdDataType_Set
            Case Else
                If value = "1" Then main.rbtnSsfcFlg1_Set.Checked = True Else main.rbtnSsfcFlg0_Set.Checked = True
                Return main.btnUpdSsfcflg_Set
        End Select
    End Function

    <Fact>
    Public Sub DataTypeFourOpensAndShowsItsName()
        ' Written before NewMain so the form reads 4 when it opens; the combo then shows "TypeB
        ' ID運用".
        iSetIni("SYSTEMINFO", "DataType", "4", mIni)
        Assert.Equal("TypeB ID運用", NewMain(4).cmbDataType_Set.Text)
    End Sub

    <Theory>
    <InlineData("DefaultLogDir", " ", 0, "ログファイル初期ディレクトリを入力してください。")>
    <InlineData("DefaultLogDir", "nosuchdir", 0, "存在しないフォルダが入力されています。")>
    <InlineData("DataType", "0", 1, "SSFC対応の場合、ID運用以外に変更できません。")>
    <InlineData("SSFCFlg", "1", 0, "ID運用以外ではSSFC対応に変更できません。")>
    Public Sub SettingsAgainstTheRulesAreRefusedBeforeAnyWrite(ByVal key As String, ByVal value As String, ByVal ssfc As Short, ByVal message As String)
        ' DataType 0 is not an ID operation type. So with SSFC on, choosing 0 is refused, and with
        ' SSFC off, turning it on is refused.
        tSysInfo.SSFCFlg = ssfc
        tSysInfo.DataType = 0
        Dim main = NewMain(4)
        ' Comparing the whole file text proves no key was written before the refusal.
        Dim before = File.ReadAllText(mIni)
        ' A single space counts as no entry. "nosuchdir" is made absolute under mDir, so it names
        ' a folder that does not exist.
        Assert.Equal({message}, Answer(Sub() Change(main, key, If(value = "nosuchdir", mDir & value, value)).PerformClick()))
        Assert.Equal(before, File.ReadAllText(mIni))
    End Sub

    ''' <summary>
    ''' Grid rows are 0-based, while the messages number rows from 1, so row 0 is 1行目.
    ''' </summary>
    <Theory>
    <InlineData(0, 0, "", "1行目：開始時刻を入力してください。")>
    <InlineData(0, 1, "", "1行目：終了時刻を入力してください。")>
    <InlineData(1, 0, "25:00", "2行目：開始時刻が不正です。")>
    <InlineData(1, 1, "x", "2行目：終了時刻が不正です。")>
    Public Sub HistoryColourBandsNeedValidTimes(ByVal row As Integer, ByVal col As Integer, ByVal value As String, ByVal message As String)
        Dim main = NewMain(4)
        Dim before = File.ReadAllText(mIni)
        ' Column 0 holds the start time and column 1 the end time. An empty cell, an hour past 23
        ' such as 25:00, or text that is not a time are all refused.
        main.dgvColor_Set(col, row).Value = value
        ' A refusal gives exactly one message, with no confirmation first.
        Assert.Equal({message}, Answer(main.btnUpdFontColor_Set))
        Assert.Equal(before, File.ReadAllText(mIni))
    End Sub

    <Theory>
    <InlineData(1, "", "pw", "pw", "", "2行目：ユーザーIDを入力してください。")>
    <InlineData(1, "sato", "", "", "佐藤", "2行目：パスワードを入力してください。")>
    <InlineData(1, "sato", "pw", "", "", "2行目：確認用パスワードを入力してください。")>
    <InlineData(1, "sato", "pw", "px", "", "2行目：パスワードと確認用パスワードの入力内容が一致しません。")>
    <InlineData(0, "", "new", "", "", "1行目：パスワードと確認用パスワードの入力内容が一致しません。")>
    <InlineData(1, "sato", "pw", "pw", "佐藤花子佐藤花子佐藤花子", "2行目：利用者名は20バイト以内で入力してください。")>
    <InlineData(1, "admin", "pw", "pw", "", "2行目：ユーザーIDが重複しています。")>
    Public Sub AccountsAreCheckedBeforeTheUpdate(ByVal row As Integer, ByVal id As String, ByVal pw As String, ByVal pw2 As String, ByVal name As String, ByVal message As String)
        Dim main = NewMain(4)
        Dim values = {id, pw, pw2, name}
        ' Only non-empty values are written, and read-only cells are skipped. So the row 0 case
        ' sets just the new password, and the blank confirmation makes it a mismatch.
        For c = 1 To 4
            If values(c - 1) <> "" AndAlso Not main.dgv_SET(c, row).ReadOnly Then main.dgv_SET(c, row).Value = values(c - 1)
        Next
        ' Twelve full-width characters go over the 20-byte name limit. "admin" in row 1 repeats
        ' row 0's ID.
        Assert.Equal({message}, Answer(main.btnUpdCertificate_Set))
        ' After any refusal, CERTIFICATE still holds only the original account.
        Assert.Equal("admin|admin|0|管理者", Query("SELECT * FROM CERTIFICATE"))
    End Sub

    <Fact>
    Public Sub AnAccountTheDatabaseRefusesRollsBackTheWholeUpdate()
        Dim main = NewMain(4)
        main.dgv_SET(4, 0).Value = "主管理者"
        ' "ADMIN" differs from "admin" only in case, so the form's duplicate check lets it
        ' through, but the database refuses the row. Row 0's rename in the same update is rolled
        ' back with it.
        main.dgv_SET(1, 1).Value = "ADMIN" : main.dgv_SET(2, 1).Value = "pw" : main.dgv_SET(3, 1).Value = "pw"
        Assert.Equal("管理者情報の変更に失敗しました。", Answer(main.btnUpdCertificate_Set).Last())
        Assert.Equal("admin|admin|0|管理者", Query("SELECT * FROM CERTIFICATE"))
        ' Row 0 keeps its "U" mark, so its change is still pending after the failure.
        Assert.Equal("U", main.dgv_SET(6, 0).Value)
    End Sub

    ''' <summary>
    ''' An old installation: SecureStorage.mdb with the tables and columns frmConvert reads, SecureStorage.ini
    ''' with the keys it copies, and its log folder with 開錠履歴_(door).csv (time, status, name, IDm).
    ''' </summary>
    Private Function OldInstallation(ByVal noTable As String, ByVal iniLogDir As Boolean, ByVal door2Csv As String) As String
        Dim old = mDir & "old" & Path.DirectorySeparatorChar
        Directory.CreateDirectory(old & "log")
        Dim tables = {"CERTIFICATE (USERID TEXT, PASSWD TEXT, AUTH INTEGER, USERNM TEXT)",
                      "CSVWORK (IDM TEXT, EMPCD TEXT, EMPNM TEXT, EMPKN TEXT, VALIDFLG INTEGER, VALIDTERM TEXT, CERTFLG INTEGER, USERNOTES TEXT, DOORNO INTEGER)",
                      "DOORS (DOORNO INTEGER, BOARDNO TEXT, SERIALNO TEXT, LOTNO TEXT, NOTES TEXT)",
                      "USERS (USERSID INTEGER, IDM TEXT, EMPCD TEXT, EMPNM TEXT, EMPKN TEXT, VALIDFLG INTEGER, VALIDTERM TEXT, CERTFLG INTEGER, NOTES TEXT)",
                      "DOORUSER (DOORNO INTEGER, USERSID INTEGER)", "USERREGWORK (IDM TEXT)"}
        ' Creates every table except the one named by noTable, matched by its name and a space; ""
        ' creates them all. USERREGWORK's insert is skipped when that table is left out, so the
        ' other inserts still run.
        Query(String.Concat(tables.Where(Function(t) Not t.StartsWith(noTable & " ")).Select(Function(t) "CREATE TABLE " & t & ";")) &
              "INSERT INTO CERTIFICATE VALUES ('admin','oldpw',0,'旧管理者'),('sato','sato1',1,'佐藤');" &
              "INSERT INTO CSVWORK VALUES ('0102030405060708','E001','山田太郎','ヤマダタロウ',1,'2030/12/31',0,'メモ',1);" &
              "INSERT INTO DOORS VALUES (1,'B0001','S0001','L01','1階'),(2,'B0002','S0002','L01','2階');" &
              "INSERT INTO USERS VALUES (7,'0102030405060708','E001','山田太郎','ヤマダタロウ',1,'2030/12/31',0,'備考');" &
              "INSERT INTO DOORUSER VALUES (1,7),(2,7);" & If(noTable = "USERREGWORK", "", "INSERT INTO USERREGWORK VALUES ('0A0B0C0D0E0F1011');"), old & "SecureStorage.mdb")
        ' When iniLogDir is False, DefaultLogDir is left out of the old ini. LOGPTN01 has no
        ' ETime, and the conversion test expects 22:00 for it.
        File.WriteAllText(old & "SecureStorage.ini", "[SYSTEMINFO]" & vbCrLf & If(iniLogDir, "DefaultLogDir=" & old & "log" & vbCrLf, "") &
                          "DoLogin=1" & vbCrLf & "DataType=1" & vbCrLf & "[LOGPTN01]" & vbCrLf & "STime=08:00" & vbCrLf & "Color=&H00FF00" & vbCrLf)
        File.WriteAllText(old & "log/開錠履歴_1.csv", "2011/05/10 09:15:00,開錠,山田太郎,0102030405060708" & vbCrLf & "2011/05/10 18:40:00,施錠,山田太郎,0102030405060708" & vbCrLf)
        ' door2Csv is door 2's only log line. A line with just time and status drives the history
        ' failure.
        File.WriteAllText(old & "log/開錠履歴_2.csv", door2Csv & vbCrLf)
        Return old
    End Function

    Private Const Line2 As String = "2011/05/11 07:05:00,開錠,山田太郎,0102030405060708"

    ''' <summary>
    ''' Types the folder into frmConvert, clicks OK or Cancel, and returns the messages answered.
    ''' Any button name other than "OK" means Cancel.
    ''' </summary>
    Private Function Convert(ByVal folder As String, ByVal button As String) As List(Of String)
        Dim conv As New frmConvert
        conv.Show()
        conv.txtFolderPath.Text = folder
        Dim b = If(button = "OK", conv.btnOK, conv.btnCancel)
        Dim messages = Answer(b)
        conv.Dispose()
        Return messages
    End Function

    <Fact>
    Public Sub ConvertCopiesAnOldInstallationIntoTheNewFiles()
        Assert.Equal({"データ移行が完了しました。"}, Convert(OldInstallation("", True, Line2), "OK"))
        ' The old accounts replace the new installation's admin/admin account.
        Assert.Equal("admin|oldpw|0|旧管理者;sato|sato1|1|佐藤", Query("SELECT * FROM CERTIFICATE ORDER BY USERID"))
        Assert.Equal("0102030405060708|E001|山田太郎|ヤマダタロウ|1|2030/12/31|0|メモ|1", Query("SELECT * FROM CSVWORK"))
        Assert.Equal("1|B0001|S0001|L01|1階;2|B0002|S0002|L01|2階", Query("SELECT DOORNO,BOARDNO,SERIALNO,LOTNO,NOTES FROM DOORS"))
        Assert.Equal("7|0102030405060708|E001|山田太郎|ヤマダタロウ|1|2030/12/31|0|備考", Query("SELECT USERSID,IDM,EMPCD,EMPNM,EMPKN,VALIDFLG,VALIDTERM,CERTFLG,NOTES FROM USERS"))
        Assert.Equal("1|7;2|7;0A0B0C0D0E0F1011", Query("SELECT * FROM DOORUSER;SELECT * FROM USERREGWORK"))
        ' Each CSV line's time, status, name and IDm are stored with the door number taken from
        ' the file name's suffix. The name and IDm come out in swapped order.
        Assert.Equal("1|2011/05/10 09:15:00|開錠|0102030405060708|山田太郎;1|2011/05/10 18:40:00|施錠|0102030405060708|山田太郎;2|2011/05/11 07:05:00|開錠|0102030405060708|山田太郎",
                     Query("SELECT DOORNO,HISTTIME,STATUS,IDM,EMPNM FROM OPENHISTWORK ORDER BY HISTTIME"))
        ' A key with a dot is read as section.key. ETime, absent from the old ini, comes out
        ' 22:00, and ConvertFlg is 1 after success.
        Assert.Equal({"1", mDir & "old" & Path.DirectorySeparatorChar & "log", "1", "08:00", "22:00", "&H00FF00", "1"},
                     {"DoLogin", "DefaultLogDir", "DataType", "LOGPTN01.STime", "LOGPTN01.ETime", "LOGPTN01.Color", "ConvertFlg"}.Select(
                        Function(k) stGetIni(If(k.Contains("."), k.Split("."c)(0), "SYSTEMINFO"), k.Split("."c).Last(), mIni)))
    End Sub

    <Fact>
    Public Sub SkippingTheConversionKeepsTheNewFilesAndAsksNoMore()
        ' Cancel shows no message and copies nothing.
        Assert.Empty(Convert(OldInstallation("", True, Line2), "Cancel"))
        Assert.Equal("admin|admin|0|管理者", Query("SELECT * FROM CERTIFICATE"))
        Assert.Equal("0", Query("SELECT COUNT(*) FROM DOORS"))
        ' ConvertFlg is set to 1 all the same, so the question is not asked again; DoLogin keeps
        ' the new file's 0.
        Assert.Equal("1", stGetIni("SYSTEMINFO", "ConvertFlg", mIni))
        Assert.Equal("0", stGetIni("SYSTEMINFO", "DoLogin", mIni))
    End Sub

    <Theory>
    <InlineData("empty path", 1, "インスト－ルフォルダを入力してください。", "0")>
    <InlineData("no folder", 1, "存在しないフォルダが入力されています。", "0")>
    <InlineData("USERREGWORK", 2, "データ移行に失敗しました。", "0")>
    <InlineData("short csv line", 2, "開錠履歴の移行に失敗しました。", "2")>
    <InlineData("no log folder in ini", 2, "開錠履歴の移行に失敗しました。", "2")>
    Public Sub AFailedConversionStopsAndRollsBackItsStep(ByVal fault As String, ByVal count As Integer, ByVal message As String, ByVal doors As String)
        ' fault builds the old installation. USERREGWORK leaves that table out, "short csv line"
        ' gives door 2 a two-field line, and "no log folder in ini" drops DefaultLogDir from the
        ' old ini.
        Dim old = OldInstallation(If(fault = "USERREGWORK", fault, ""), fault <> "no log folder in ini", If(fault = "short csv line", "2011/05/11 07:05:00,開錠", Line2))
        ' A snapshot of the old database, to show the conversion only reads it.
        Dim oldData = Query("SELECT * FROM CERTIFICATE;SELECT * FROM DOORS", old & "SecureStorage.mdb")
        ' The empty path and the folder that does not exist are refused before anything is read.
        Dim messages = Convert(If(fault = "empty path", "", If(fault = "no folder", mDir & "none/", old)), "OK")
        ' The path errors give one message and the other faults two, the last being the failure.
        Assert.Equal(count, messages.Count)
        Assert.Equal(message, messages.Last())
        ' The database step commits before the history step starts; the history step rolls back whole.
        Assert.Equal(doors, Query("SELECT COUNT(*) FROM DOORS"))
        Assert.Equal(If(doors = "0", "admin|admin|0|管理者", "admin|oldpw|0|旧管理者;sato|sato1|1|佐藤"), Query("SELECT * FROM CERTIFICATE ORDER BY USERID"))
        ' No history row survives in any case.
        Assert.Equal("0", Query("SELECT COUNT(*) FROM OPENHISTWORK"))
        Assert.Equal(oldData, Query("SELECT * FROM CERTIFICATE;SELECT * FROM DOORS", old & "SecureStorage.mdb"))
        ' ConvertFlg stays 0, so the conversion is offered again.
        Assert.Equal("0", stGetIni("SYSTEMINFO", "ConvertFlg", mIni))
        If fault <> "short csv line" Then Return
        ' Run again once the log is mended: the copied tables are not inserted twice.
        File.WriteAllText(old & "log/開錠履歴_2.csv", Line2 & vbCrLf)
        Assert.Equal({"データ移行が完了しました。"}, Convert(old, "OK"))
        ' Two doors, one user and one CSVWORK row after the second run: the counts have not
        ' doubled.
        Assert.Equal("2;1;1", Query("SELECT COUNT(*) FROM DOORS;SELECT COUNT(*) FROM USERS;SELECT COUNT(*) FROM CSVWORK"))
    End Sub

End Class
