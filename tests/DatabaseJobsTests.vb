Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports SecureStorage

''' <summary>
''' The History, Users and Doors tabs of the main window on the shipped database: two doors, two
''' users (Tanaka on doors 1 and 2, Sato on door 2) and four history rows.
''' </summary>
Public Class DatabaseJobsTests
    Inherits AppFolderTest

    ''' <summary>
    ''' The main window every test here drives; NewMain registers it with the base class, whose
    ''' Dispose disposes it before the temporary folder is deleted.
    ''' </summary>
    Private ReadOnly main As frmMain

    ''' <summary>
    ''' Seeds the shipped database through sqlite3 before NewMain runs, so the window is built over
    ''' these rows; the history tab's user combo checked in HistorySearchAndClear already holds both
    ''' users.
    ''' </summary>
    Public Sub New()
        ' DOORUSER rows are (DOORNO, USERSID): door 1 has user 1, door 2 has users 1 and 2, which
        ' the queries below print as "1|1;2|1;2|2". Each user gets two history rows, the later one
        ' with LATESTFLG 1, so OPENHISTWORK starts at 4 rows whose LATESTFLG sums to 2.
        Sql("INSERT INTO DOORS (DOORNO, NOTES) VALUES (1, 'Front'), (2, 'Back');" &
            "INSERT INTO USERS (IDM, EMPCD, EMPNM, VALIDFLG, CERTFLG) VALUES ('0123456789ABCDEF', 'E001', 'Tanaka', 0, 0), ('0011223344556677', 'E002', 'Sato', 0, 0);" &
            "INSERT INTO DOORUSER VALUES (1, 1), (2, 1), (2, 2);" &
            "INSERT INTO OPENHISTWORK (HISTTIME, STATUS, IDM, DOORNO, EMPNM, HISTGETTIME, LATESTFLG) VALUES " &
            "('2024/05/01 08:15:00', '開錠', '0123456789ABCDEF', 1, 'Tanaka', '2024/05/02 13:00:00', 0), ('2024/05/01 23:30:00', '施錠', '0123456789ABCDEF', 1, 'Tanaka', '2024/05/02 13:00:00', 1)," &
            "('2024/05/02 03:00:00', '開錠', '0011223344556677', 2, 'Sato', '2024/05/02 13:05:00', 0), ('2024/05/02 12:00:00', '開錠', '0011223344556677', 2, 'Sato', '2024/05/02 13:05:00', 1)")
        ' Opens on tab 0, the history tab; the user and door tests switch to tab 1 or 2 before
        ' clicking that tab's buttons.
        main = NewMain()
    End Sub

    ''' <summary>
    ''' Column col of every row as text, empty cells dropped: CStr(Nothing) is Nothing, and VB
    ''' compares Nothing equal to "", so a grid's blank new row never appears. After the door-1 user
    ''' search the grid has two rows but this yields one name.
    ''' </summary>
    Private Function Rows(ByVal grid As DataGridView, ByVal col As Integer) As String()
        Return Enumerable.Range(0, grid.RowCount).Select(Function(r) CStr(grid(col, r).Value)).Where(Function(v) v <> "").ToArray()
    End Function

    ''' <summary>What Ctrl+Shift+right-click on the settings tab's small panel toggles, then the door tab.</summary>
    Private Sub ShowCsvButtons()
        ' Sets the private flag by name through reflection; if the field is renamed, GetField
        ' returns Nothing and SetValue fails with a NullReferenceException. Tab 2 is selected
        ' afterwards so clicks on the CSV buttons are not ignored.
        GetType(frmMain).GetField("blnShowCsv", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(main, True)
        main.tabControl.SelectedIndex = 2
    End Sub

    ' ---- History tab ----

    <Fact>
    Public Sub HistorySearchAndClear()
        ' The blank first entry carries ItemData -1 and the two users 0 and 1, in the order they
        ' were inserted.
        Assert.Equal({-1, 0, 1}, Enumerable.Range(0, 3).Select(Function(i) CInt(main.cmbUserName_HI.Items(i).ItemData)).ToArray())
        main.txtIdm_HI.Text = "0011223344556677"
        ' An empty list from Answer means the search showed no message box at all.
        Assert.Empty(Answer(main.btnSearch_HI))
        ' The exact IDm match returns only user 2's two rows; column 2 holds the history time.
        Assert.Equal({"2024/05/02 03:00:00", "2024/05/02 12:00:00"}, Rows(main.dgv_HI, 2))
        ' Row 0 is at 03:00, inside the 22:00 to 06:00 band, so it takes LogPtn(1)'s colour; the
        ' And mask drops the alpha byte that ToArgb includes.
        Assert.Equal(&HFF0000, main.dgv_HI(2, 0).Style.ForeColor.ToArgb() And &HFFFFFF)
        main.btnClear_HI.PerformClick()
        ' Unlike the user and door grids, the history grid keeps no rows at all after Clear.
        Assert.Equal(0, main.dgv_HI.RowCount)
        Assert.Equal("", main.txtIdm_HI.Text)
    End Sub

    <Fact>
    Public Sub HistoryLogThatFailsToImportIsKeptAndNothingChanges()
        ' subGetOpenHistoryList(1) imports from the log file named on the parameter file's second
        ' line; the log's content is used as it stands.
        File.WriteAllLines(mDir & "E_Locker_Param.txt", {"0x1000", mDir & "log.csv"})
        File.WriteAllLines(mDir & "log.csv", {"1,0x0001,0x12AB,0x00,8,2024,05,03,10,00,00", "SN0001", "----------------", "2024,05,03"})
        ' A single message box and nothing more: the import is refused as a whole.
        Assert.Equal({"履歴取得に失敗しました。"}, Answer(Sub() subGetOpenHistoryList(1)).ToArray())
        Assert.True(File.Exists(mDir & "log.csv"))
        ' The failed import leaves the log in place and OPENHISTWORK as seeded, 4 rows with
        ' LATESTFLG summing to 2, so no old row lost its flag.
        Assert.Equal("4|2", Query("SELECT COUNT(*), SUM(LATESTFLG) FROM OPENHISTWORK"))
    End Sub

    ''' <summary>
    ''' An exact "0123" finds nothing because it is only a prefix; "4455" by part matches user 2's
    ''' IDm; an exact "sato" still matches the stored name, so exact name matching ignores case; "a"
    ''' by part matches both users; combo index 2 is door 2.
    ''' </summary>
    <Theory>
    <InlineData("IDm", "0123456789ABCDEF", True, "2024/05/01 08:15:00|2024/05/01 23:30:00")>
    <InlineData("IDm", "0123", True, "")>
    <InlineData("IDm", "4455", False, "2024/05/02 03:00:00|2024/05/02 12:00:00")>
    <InlineData("Name", "sato", True, "2024/05/02 03:00:00|2024/05/02 12:00:00")>
    <InlineData("Name", "a", False, "2024/05/01 08:15:00|2024/05/01 23:30:00|2024/05/02 03:00:00|2024/05/02 12:00:00")>
    <InlineData("Door", "2", True, "2024/05/02 03:00:00|2024/05/02 12:00:00")>
    Public Sub HistoryFiltersMatchExactlyOrByPart(ByVal filter As String, ByVal value As String, ByVal exact As Boolean, ByVal times As String)
        Select Case filter
            ' Each "1" radio button is checked for a by-part search and left unchecked for an
            ' exact one.
            Case "IDm" : main.txtIdm_HI.Text = value : main.rbtnIdm1_HI.Checked = Not exact
            Case "Name" : main.cmbUserName_HI.Text = value : main.rbtnUserName1_HI.Checked = Not exact
            ' The combo index doubles as the door number here because index 0 is the blank entry.
            Case "Door" : main.cmbDoorNo_HI.SelectedIndex = CInt(value) : main.rbtnDoorNo1_HI.Checked = Not exact
        End Select
        Dim texts = Answer(main.btnSearch_HI)
        Assert.Equal(times, String.Join("|", Rows(main.dgv_HI, 2)))
        ' A search with no hits shows exactly one message box and leaves the grid empty; a search
        ' with hits shows none.
        Assert.Equal(If(times = "", {"検索条件に合致する情報はありませんでした。"}, {}), texts.ToArray())
    End Sub

    <Fact>
    Public Sub HistoryListAfterAReadShowsOnlyTheLatestRows()
        ' Called as after a read, the list shows only rows with LATESTFLG 1, each user's later
        ' row: the 23:30 and the 12:00 one.
        subGetOpenHistList(main, False)
        Assert.Equal({"2024/05/01 23:30:00", "2024/05/02 12:00:00"}, Rows(main.dgv_HI, 2))
    End Sub

    ''' <summary>
    ''' Bands include their start and exclude their end: 06:00:00 and 21:59:59 fall in LogPtn(0),
    ''' while 22:00:00 and 05:59:59 fall in LogPtn(1), whose band runs past midnight.
    ''' </summary>
    <Theory>
    <InlineData("06:00:00", &HFF00)>
    <InlineData("21:59:59", &HFF00)>
    <InlineData("22:00:00", &HFF0000)>
    <InlineData("05:59:59", &HFF0000)>
    Public Sub HistoryRowsTakeTheColourOfTheirTimeBand(ByVal time As String, ByVal rgb As Integer)
        ' Gives band 0 a colour distinct from band 1; tSysInfo is shared module state, but the
        ' base constructor assigns a fresh LogPtn array for every test, so the change does not
        ' carry over.
        tSysInfo.LogPtn(0).Color = "&H00FF00"
        ' Only this one row remains, so row 0 is the row under test; its IDm matches no user.
        Sql("DELETE FROM OPENHISTWORK; INSERT INTO OPENHISTWORK (HISTTIME, IDM, DOORNO) VALUES ('2024/05/03 " & time & "', 'X', 1)")
        main.btnSearch_HI.PerformClick()
        ' Column 0 is checked here and column 2 in HistorySearchAndClear, so the colour reaches
        ' both cells.
        Assert.Equal(rgb, main.dgv_HI(0, 0).Style.ForeColor.ToArgb() And &HFFFFFF)
    End Sub

    ' ---- Users tab ----

    <Fact>
    Public Sub UserSearchAndClear()
        main.tabControl.SelectedIndex = 1
        ' Index 1 is door 1, which only user 1 may open.
        main.cmbDoorNo_UI.SelectedIndex = 1
        main.btnSearch_UI.PerformClick()
        Assert.Equal({"Tanaka"}, Rows(main.dgv_UI, 2))
        ' Column 3 lists a user's doors as number, full-width colon and notes, joined by "/".
        Assert.Equal("1：Front/2：Back", main.dgv_UI(3, 0).Value)
        main.btnClear_UI.PerformClick()
        ' Clear keeps the grid's empty new row and puts the door filter back to index 0.
        Assert.Equal(1, main.dgv_UI.RowCount)
        Assert.Equal(0, main.cmbDoorNo_UI.SelectedIndex)
    End Sub

    <Fact>
    Public Sub UserAddAndEditThenUpdate()
        main.tabControl.SelectedIndex = 1
        ' After the search rows 0 and 1 hold the two users and row 2 is the new row.
        main.btnSearch_UI.PerformClick()
        main.dgv_UI(1, 2).Value = "00AA00AA00AA00AA"
        main.dgv_UI(2, 2).Value = "Suzuki"
        main.dgv_UI(2, 1).Value = "Sato Jiro"
        ' Choose edits through the combo's editing control as a user would; index 2 in column 7
        ' stores VALIDFLG 2, index 1 in column 9 stores CERTFLG 1.
        Choose(main.dgv_UI, 7, 1, 2)
        Choose(main.dgv_UI, 9, 2, 1)
        ' The validity cell's formatted value shows code and label together; untouched row 0 shows
        ' code 0.
        Assert.Equal({"0:有効", "2:無効"}, {main.dgv_UI(7, 0).FormattedValue, main.dgv_UI(7, 1).FormattedValue})
        ' Update asks first and then reports; Answer's first-button reply is the confirmation.
        Assert.Equal({"ユーザー情報を更新しますか？", "ユーザー情報を更新しました。"}, Answer(main.btnUPD_UI).ToArray())
        ' The new row gets USERSID 3 and the default VALIDFLG 0; for user 2 only the edited name
        ' and flag change.
        Assert.Equal("1|Tanaka|0|0;2|Sato Jiro|2|0;3|Suzuki|0|1", Query("SELECT USERSID, EMPNM, VALIDFLG, CERTFLG FROM USERS ORDER BY USERSID"))
        ' After the update, column 11 of the new row shows the id the database assigned to it.
        Assert.Equal("3", main.dgv_UI(11, 2).Value)
        ' The history tab's name combo is reloaded after its blank entry with the renamed and the
        ' added user.
        Assert.Equal({"", "Tanaka", "Sato Jiro", "Suzuki"}, main.cmbUserName_HI.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
    End Sub

    ''' <summary>
    ''' No search runs, so every row is new: typing into row 0 makes row 1. Cases are an empty IDm
    ''' on row 2, a lower-case copy of a stored IDm (refused, so that check ignores case) and a
    ''' second "NEW", reported on row 1, the first of the pair; rows count from 1.
    ''' </summary>
    <Theory>
    <InlineData("", "2行目：IDmを入力してください。")>
    <InlineData("0123456789abcdef", "2行目：既に登録されているIDmです。")>
    <InlineData("NEW", "1行目：IDmが重複しています。")>
    Public Sub UserUpdateRefusesABadNewRow(ByVal idm As String, ByVal message As String)
        main.tabControl.SelectedIndex = 1
        main.dgv_UI(2, 0).Value = "First"
        main.dgv_UI(1, 0).Value = "NEW"
        main.dgv_UI(2, 1).Value = "Second"
        main.dgv_UI(1, 1).Value = idm
        Assert.Equal({message}, Answer(main.btnUPD_UI).ToArray())
        ' USERS still holds its two seeded rows: a refused update writes nothing, not even the
        ' valid first row.
        Assert.Equal("2", Query("SELECT COUNT(*) FROM USERS"))
    End Sub

    <Fact>
    Public Sub UserDeleteTakesItsDoorsWithIt()
        main.tabControl.SelectedIndex = 1
        main.btnSearch_UI.PerformClick()
        ' Column 0 is the delete button; Answer confirms the prompt, and the last message names
        ' the deleted IDm.
        Dim texts = Answer(Sub() ClickCell(main.dgv_UI, 0, 0))
        Assert.Equal("IDm：0123456789ABCDEFを削除しました。", texts.Last())
        Assert.Equal("0011223344556677", Query("SELECT IDM FROM USERS"))
        ' The user's DOORUSER rows go with it, leaving only door 2's row for user 2.
        Assert.Equal("2|2", Query("SELECT * FROM DOORUSER"))
        Assert.Equal({"Sato"}, Rows(main.dgv_UI, 2))
    End Sub

    <Theory>
    <InlineData(True, "1|1;1|2;2|1;2|2")>
    <InlineData(False, "1|1;2|1;2|2")>
    Public Sub UserDoorsAreSetInFrmSetOpenAuth(ByVal update As Boolean, ByVal doorUser As String)
        main.tabControl.SelectedIndex = 1
        main.btnSearch_UI.PerformClick()
        ' Column 4 of row 1 opens user 2's door dialog; onDialog runs once that dialog is visible.
        Dim texts = Answer(Sub() ClickCell(main.dgv_UI, 4, 1),
                           Sub(f)
                               Dim d = DirectCast(f, frmSetOpenAuth)
                               ' A plain CellClick on column 1 of row 0 toggles door 1 for this
                               ' user.
                               ClickCell(d.dgv, 1, 0, False)
                               If update Then d.btnUpd.PerformClick() Else d.btnExit.PerformClick()
                           End Sub)
        ' Update asks to confirm, and Exit after a change asks whether to drop it; both are
        ' answered with the first button, so Update saves and Exit discards.
        Assert.Equal(If(update, "開錠権限を更新しますか？", "開錠権限が変更されていますが、キャンセルしてもよろしいですか？"), texts.First())
        Assert.Equal(doorUser, Query("SELECT * FROM DOORUSER ORDER BY DOORNO, USERSID"))
        Assert.Equal(If(update, "1：Front/2：Back", "2：Back"), main.dgv_UI(3, 1).Value)
        ' Either path shows exactly one message box, and the main window is enabled again once the
        ' dialog closes.
        Assert.Single(texts)
        Assert.True(main.Enabled)
    End Sub

    ''' <summary>A database that refuses the new rows (here a trigger): both permission dialogs say so and stay open; nothing changes.</summary>
    <Fact>
    Public Sub PermissionsTheDatabaseRefusesAreReportedAndNothingChanges()
        ' The trigger aborts every insert into DOORUSER, so any save of new permissions fails
        ' inside the database.
        Sql("CREATE TRIGGER refuse BEFORE INSERT ON DOORUSER BEGIN SELECT RAISE(ABORT, 'refused'); END")
        main.tabControl.SelectedIndex = 1
        main.btnSearch_UI.PerformClick()
        ' The same edit as in UserDoorsAreSetInFrmSetOpenAuth, door 1 for user 2, then Update and
        ' Exit.
        Dim texts = Answer(Sub() ClickCell(main.dgv_UI, 4, 1),
                           Sub(f)
                               ClickCell(DirectCast(f, frmSetOpenAuth).dgv, 1, 0, False)
                               DirectCast(f, frmSetOpenAuth).btnUpd.PerformClick()
                               DirectCast(f, frmSetOpenAuth).btnExit.PerformClick()
                           End Sub)
        ' The second box follows the confirmation; StartsWith leaves room for the database error
        ' appended to the message.
        Assert.StartsWith("開錠権限の更新に失敗しました。", texts(1))
        Assert.Equal("2：Back", main.dgv_UI(3, 1).Value)
        main.tabControl.SelectedIndex = 2
        main.btnSearch_DI.PerformClick()
        ' Door 1's dialog this time; column 2 of its row 1 toggles user 2.
        texts = Answer(Sub() ClickCell(main.dgv_DI, 5, 0),
                       Sub(f)
                           ClickCell(DirectCast(f, frmSetOpenAuth2).dgv, 2, 1, False)
                           DirectCast(f, frmSetOpenAuth2).btnUpd.PerformClick()
                           DirectCast(f, frmSetOpenAuth2).btnExit.PerformClick()
                       End Sub)
        Assert.StartsWith("開錠権限の更新に失敗しました。", texts(1))
        Assert.Equal("0123456789ABCDEF", main.dgv_DI(4, 0).Value)
        ' DOORUSER keeps exactly its seeded rows after both refused saves.
        Assert.Equal("1|1;2|1;2|2", Query("SELECT * FROM DOORUSER ORDER BY DOORNO, USERSID"))
    End Sub

    ' ---- Doors tab ----

    <Fact>
    Public Sub DoorSearchAndClear()
        main.tabControl.SelectedIndex = 2
        main.txtIdm_DI.Text = "0011223344556677"
        ' Searching by IDm, only door 2 holds user 2.
        main.btnSearch_DI.PerformClick()
        Assert.Equal({"2"}, Rows(main.dgv_DI, 1))
        ' Column 4 lists the door's users' IDms joined by "/", user 1 first.
        Assert.Equal("0123456789ABCDEF/0011223344556677", main.dgv_DI(4, 0).Value)
        main.btnClear_DI.PerformClick()
        Assert.Equal(1, main.dgv_DI.RowCount)
        Assert.Equal("", main.txtIdm_DI.Text)
    End Sub

    <Fact>
    Public Sub DoorAddAndEditThenUpdate()
        main.tabControl.SelectedIndex = 2
        main.btnSearch_DI.PerformClick()
        ' Row 2 is the new row, given door number 3.
        main.dgv_DI(1, 2).Value = "3"
        ' Door 3 gets type index 1 and door 2 type index 0; door 1's type cell is never touched.
        Choose(main.dgv_DI, 3, 2, 1)
        Choose(main.dgv_DI, 3, 1, 0)
        main.dgv_DI(6, 2).Value = "C003"
        main.dgv_DI(2, 0).Value = "Main gate"
        Assert.Equal({"扉情報を更新しますか？", "扉情報を更新しました。"}, Answer(main.btnUpd_DI).ToArray())
        ' Door 1's DOORTYPE stays NULL, printed empty, since only chosen type cells are written;
        ' door 3 also keeps its company code.
        Assert.Equal("1||Main gate|;2|0|Back|;3|1||C003", Query("SELECT DOORNO, DOORTYPE, NOTES, COMPANYCODE FROM DOORS ORDER BY DOORNO"))
        Assert.Equal("CylebexFM", main.dgv_DI(3, 2).FormattedValue)
        ' Once saved, a door's number cell becomes read-only.
        Assert.True(main.dgv_DI(1, 2).ReadOnly)
        ' The history door combo is reloaded: the blank entry plus three doors gives 4.
        Assert.Equal(4, main.cmbDoorNo_HI.Items.Count)
    End Sub

    ''' <summary>
    ''' Clear leaves only the new row, so both rows are new, with door 5 on row 1. Cases are an
    ''' empty number, a non-numeric "x", the stored door 2, and a second 5 reported on row 1.
    ''' </summary>
    <Theory>
    <InlineData("", "2行目：扉番号を入力してください。")>
    <InlineData("x", "2行目：扉番号は数値で入力してください。")>
    <InlineData("2", "2行目：既に登録されている扉番号です。")>
    <InlineData("5", "1行目：扉番号が重複しています。")>
    Public Sub DoorUpdateRefusesABadNewRow(ByVal doorNo As String, ByVal message As String)
        main.tabControl.SelectedIndex = 2
        main.btnClear_DI.PerformClick()
        main.dgv_DI(2, 0).Value = "a"
        main.dgv_DI(1, 0).Value = "5"
        main.dgv_DI(2, 1).Value = "b"
        main.dgv_DI(1, 1).Value = doorNo
        Assert.Equal({message}, Answer(main.btnUpd_DI).ToArray())
        ' DOORS still holds its two seeded rows: the valid first row is not written either.
        Assert.Equal("2", Query("SELECT COUNT(*) FROM DOORS"))
    End Sub

    <Fact>
    Public Sub DoorDeleteTakesItsUsersWithIt()
        main.tabControl.SelectedIndex = 2
        main.btnSearch_DI.PerformClick()
        ' Column 0 of row 1 deletes door 2; the last message is the deletion report.
        Assert.Equal("扉情報を削除しました。", Answer(Sub() ClickCell(main.dgv_DI, 0, 1)).Last())
        Assert.Equal("1", Query("SELECT DOORNO FROM DOORS"))
        ' Door 2's DOORUSER rows go with it, leaving door 1 with user 1.
        Assert.Equal("1|1", Query("SELECT * FROM DOORUSER"))
        Assert.Equal({"1"}, Rows(main.dgv_DI, 1))
    End Sub

    <Theory>
    <InlineData(True, "1|1;1|2;2|1;2|2")>
    <InlineData(False, "1|1;2|1;2|2")>
    Public Sub DoorUsersAreSetInFrmSetOpenAuth2(ByVal update As Boolean, ByVal doorUser As String)
        main.tabControl.SelectedIndex = 2
        main.btnSearch_DI.PerformClick()
        ' Column 5 of row 0 opens door 1's user dialog; column 2 of its row 1 toggles user 2.
        Dim texts = Answer(Sub() ClickCell(main.dgv_DI, 5, 0),
                           Sub(f)
                               Dim d = DirectCast(f, frmSetOpenAuth2)
                               ClickCell(d.dgv, 2, 1, False)
                               If update Then d.btnUpd.PerformClick() Else d.btnExit.PerformClick()
                           End Sub)
        Assert.Equal(If(update, "開錠権限を更新しますか？", "開錠権限が変更されていますが、キャンセルしてもよろしいですか？"), texts.First())
        Assert.Equal(doorUser, Query("SELECT * FROM DOORUSER ORDER BY DOORNO, USERSID"))
        ' Column 4 gains user 2's IDm only when the change is saved.
        Assert.Equal(If(update, "0123456789ABCDEF/0011223344556677", "0123456789ABCDEF"), main.dgv_DI(4, 0).Value)
        Assert.Single(texts)
        Assert.True(main.Enabled)
    End Sub

    ''' <summary>
    ''' The file's first line is the door filter as typed (empty for all doors), then the header,
    ''' then one door,IDm,employee-code line per DOORUSER pair, ordered by door and then user.
    ''' </summary>
    <Theory>
    <InlineData("2", "2|扉番号,IDm,ID|2,0123456789ABCDEF,E001|2,0011223344556677,E002")>
    <InlineData("", "|扉番号,IDm,ID|1,0123456789ABCDEF,E001|2,0123456789ABCDEF,E001|2,0011223344556677,E002")>
    Public Sub DoorUserCsvIsExported(ByVal doorNo As String, ByVal lines As String)
        ShowCsvButtons()
        ' The first form asks for the door number and the second for the output path; each
        ' onDialog call takes the next input.
        Dim inputs As New Queue(Of String)({doorNo, mDir & "out.csv"})
        Dim texts = Answer(main.btnOutputCsv_DI, Sub(f) Enter(f, inputs.Dequeue()))
        Assert.Equal({"CSV書き出しが完了しました。"}, texts.ToArray())
        Assert.Equal(lines, String.Join("|", File.ReadAllLines(mDir & "out.csv")))
    End Sub

    ''' <summary>
    ''' The first line names the door to replace (empty for all), the second is a header. Case 1
    ''' replaces door 1's users with user 2 and skips the unknown IDm silently; case 2 replaces
    ''' every door with its one row; a row for door 9 or without a door number refuses the whole
    ''' file.
    ''' </summary>
    <Theory>
    <InlineData("1|h|1,0011223344556677,E002|1,NOSUCH,E009", "CSV読み込みが完了しました。", "1|2;2|1;2|2")>
    <InlineData("|h|2,0123456789ABCDEF,E001", "CSV読み込みが完了しました。", "2|1")>
    <InlineData("1|h|1,0011223344556677,E002|9,0011223344556677,E002", "CSVファイルに登録されていない扉番号が入力されています。", "1|1;2|1;2|2")>
    <InlineData("1|h|,0011223344556677,E002", "扉番号は必須項目です。", "1|1;2|1;2|2")>
    <InlineData("1|h", "System.IO.IOException", "1|1;2|1;2|2")>
    Public Sub DoorUserCsvIsImported(ByVal lines As String, ByVal message As String, ByVal doorUser As String)
        ShowCsvButtons()
        File.WriteAllLines(mDir & "in.csv", lines.Split("|"c))
        ' A file another program holds cannot be opened: the error is shown.
        Using If(message.StartsWith("System."), File.Open(mDir & "in.csv", FileMode.Open, FileAccess.ReadWrite, FileShare.None), Nothing)
            ' With the file held by FileShare.None while the path is accepted, the import's open
            ' fails and the message begins with the exception's type name.
            Dim texts = Answer(main.btnInputCsv_DI, Sub(f) Enter(f, mDir & "in.csv"))
            Assert.StartsWith(message, texts.First())
        End Using
        Assert.Equal(doorUser, Query("SELECT * FROM DOORUSER ORDER BY DOORNO, USERSID"))
    End Sub

End Class
