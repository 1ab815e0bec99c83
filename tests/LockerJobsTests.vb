Imports System.Diagnostics
Imports System.Linq
Imports System.Windows.Forms
Imports SecureStorage

''' <summary>
''' SecureStorage's locker jobs through its forms: E_Locker.exe in Secu2 of the application folder, on the
''' locker stand-in that socat joins to the pty Secu2/COM1 (E_Locker.exe.config's port, relative to Secu2).
''' </summary>
Public Class LockerJobsTests
    Inherits AppFolderTest
    Implements IDisposable

    ''' <summary>
    ''' Folder of the test binaries, holding E_Locker.exe, DortaRex.dll, E_Locker.exe.config and
    ''' LockerStandIn.exe; the current directory is set back to it in DisposeLocker.
    ''' </summary>
    Private ReadOnly mBin As String = AppDomain.CurrentDomain.BaseDirectory
    Private mSocat As Process
    ''' <summary>
    ''' Card IDs of 16 hex digits; the locker's state file pads each with 16 zeros to 32. Yamada is
    ''' both on the locker and in USERS, Sato only in the locker's log, Suzuki only in USERS.
    ''' </summary>
    Private Const Yamada As String = "0123456789ABCDEF", Sato As String = "1111222233334444", Suzuki As String = "5555666677778888"

    Public Sub New()
        Directory.CreateDirectory(mDir & "Secu1")
        For Each f As String In {"E_Locker.exe", "DortaRex.dll", "E_Locker.exe.config"}
            ' Overwrite is on, so copies already in Secu2 are replaced by the built ones.
            File.Copy(Path.Combine(mBin, f), mDir & "Secu2/" & f, True)
        Next
        File.WriteAllLines(StateFile, {"clock=-90", "serial=SN0001", "company=0x12AB", "idmode=0", "idsize=8",
            "id=" & Yamada & "0000000000000000,8,0", "id=99998888777766660000000000000000,8,0",
            "log=2024/01/02 03:04:05,0x0200,6,1," & Yamada & "0000000000000000",
            "log=2024/02/03 23:05:06,0x0400,6,2," & Sato & "0000000000000000"})
        ' Door 1 has no board number, so the locker's SN0001 is taken on first contact; door 3's
        ' SN9999 differs from the locker's and gives the mismatch case.
        Sql("INSERT INTO USERS (IDM, EMPNM, VALIDFLG, CERTFLG) VALUES ('" & Yamada & "', '山田太郎', 0, 0), ('" & Sato & "', '佐藤花子', 0, 0), ('" & Suzuki & "', '鈴木一郎', 0, 0);" &
            "INSERT INTO DOORS (DOORNO, DOORTYPE, BOARDNO, NOTES) VALUES (1, 1, NULL, '正面'), (3, 1, 'SN9999', '側面')")
        ' LockerErrorsShowTheirMessagesAndImportNothing lowers this to 2 and counts the launches
        ' in SecureEvent.log.
        tSysInfo.MaxRetryCnt = 3
        ' E_Locker, started by the CreateProcess stand-in, inherits it
        Environment.SetEnvironmentVariable("LD_PRELOAD", Path.Combine(mRoot, "stubs", "native", "libmonohelper.so"))
    End Sub

    Private ReadOnly Property StateFile As String
        Get
            Return mDir & "state.txt"
        End Get
    End Property

    Private Sub StartLocker()
        ' The pty path must match the port in E_Locker.exe.config, resolved relative to Secu2.
        mSocat = StartSocat(mDir & "Secu2/COM1", "mono " & Path.Combine(mBin, "LockerStandIn.exe") & " " & StateFile)
    End Sub

    <Fact>
    Public Sub HistoryFromLockerFillsTheBoardNumberAndImportsTheLogWithNames()
        StartLocker()
        Dim main As frmMain = NewMain()
        ' Index 1 is door 1, which has no board number yet.
        main.cmbDoorNo_HI.SelectedIndex = 1
        Assert.Equal(1, Answer(main.btnGetHistFromLocker_HI).Count)
        ' The locker's serial fills BOARDNO and its company 0x12AB is stored as 12AB.
        Assert.Equal("1|SN0001|12AB", Query("SELECT DOORTYPE, BOARDNO, COMPANYCODE FROM DOORS WHERE DOORNO=1"))
        ' Query joins columns with "|" and rows with ";"; both records get their names from USERS
        ' by IDm and are flagged latest.
        Assert.Equal("2024/01/02 03:04:05|" & Yamada & "|山田太郎|1;2024/02/03 23:05:06|" & Sato & "|佐藤花子|1",
                     Query("SELECT HISTTIME, IDM, EMPNM, LATESTFLG FROM OPENHISTWORK WHERE DOORNO=1 ORDER BY HISTTIME"))
        Assert.Equal(2, main.dgv_HI.RowCount)
        Assert.Equal({"山田太郎", "佐藤花子"}, {CStr(main.dgv_HI(4, 0).Value), CStr(main.dgv_HI(4, 1).Value)})
    End Sub

    ''' <summary>The locker first holds Yamada's and an unknown ID; the door permits Yamada and Suzuki.</summary>
    <Fact>
    Public Sub PermittedUsersAreComparedWithTheLockerAndWrittenToIt()
        StartLocker()
        ' DOORUSER gives door 1 the first and third users inserted, Yamada and Suzuki.
        Sql("UPDATE DOORS SET BOARDNO='SN0001' WHERE DOORNO=1; INSERT INTO DOORUSER VALUES (1, 1), (1, 3)")
        Dim main As frmMain = NewMain()
        Dim auth As New frmSetOpenAuth2
        Try
            main.tabControl.SelectedIndex = 2
            main.btnSearch_DI.PerformClick()
            auth.setSelectedIndex(0)
            auth.setFrm(main)
            auth.Show()
            Assert.Equal({"情報読み取りを行いますか？", "情報読み取りが完了しました。"}, Answer(auth.btnRwRead))
            Assert.Equal(4, auth.dgv.RowCount)
            ' Column 4 marks rows found on the locker: Yamada in row 0 and the unknown ID, listed
            ' last in row 3.
            Assert.Equal({"あり", "", "", "あり"}, Enumerable.Range(0, 4).Select(Function(r) CStr(auth.dgv(4, r).Value)).ToArray())
            ' The unknown ID is shown without the locker's zero padding.
            Assert.Equal("9999888877776666", CStr(auth.dgv(0, 3).Value))

            Assert.Equal({"情報書き込みを行いますか？", "情報書き込みが完了しました。"}, Answer(auth.btnRwWrite))
            ' Writing replaces the locker's list with the door's permitted users only, so the
            ' unknown ID is gone.
            Assert.Equal({"id=" & Yamada & "0000000000000000,8,0", "id=" & Suzuki & "0000000000000000,8,0"},
                         Array.FindAll(File.ReadAllLines(StateFile), Function(s) s.StartsWith("id=")))
        Finally
            auth.Dispose()
            main.Dispose()
        End Try
    End Sub

    ''' <summary>The entered time is 2 days ahead; the locker's clock was 90 seconds behind.</summary>
    <Fact>
    Public Sub ClockIsSetToTheEnteredTimeAndTheLogCorrected()
        StartLocker()
        Sql("UPDATE DOORS SET BOARDNO='SN0001' WHERE DOORNO=1")
        Dim main As frmMain = NewMain()
        Dim target As Date = Today.AddDays(2).AddHours(12)
        main.tabControl.SelectedIndex = 3
        main.dgv_TS.CurrentCell = main.dgv_TS(0, 0)
        main.rbtnSelectTime1_TS.Checked = True
        main.txtDate_TS.Text = target.ToString("yyyy/MM/dd")
        main.txtTime_TS.Text = "12:00:00"
        ' The shift is taken from the clock between the click and the end of the job.
        Dim shiftMax As Double = (target - Now).TotalSeconds
        Assert.Equal("時刻設定が完了しました。", Answer(main.btnSetting_TS).Last())
        Dim shiftMin As Double = (target - Now).TotalSeconds
        Dim clock As String = Array.Find(File.ReadAllLines(StateFile), Function(s) s.StartsWith("clock="))
        Assert.InRange(CLng(clock.Substring(6)), shiftMin - 2, shiftMax + 2)
        Dim corrected As Date = Date.Parse(Query("SELECT HISTTIME FROM OPENHISTWORK WHERE IDM='" & Yamada & "' AND LATESTFLG=1"))
        ' Yamada's record moves by the locker's former 90-second lag plus the shift; at 12:00
        ' today the shift is 172800 seconds, so the record moves about 172890 seconds.
        Assert.InRange((corrected - New Date(2024, 1, 2, 3, 4, 5)).TotalSeconds, 90 + shiftMin - 3, 90 + shiftMax + 3)
        Assert.Equal(target.ToString("yyyy/MM/dd HH:mm:ss"), Query("SELECT SYNCTIME FROM DOORS WHERE DOORNO=1"))
        Assert.Equal(target, CDate(main.dgv_TS(4, 0).Value))
    End Sub

    <Fact>
    Public Sub PortsAreReadFromAndWrittenToELockersSettings()
        Dim main As frmMain = NewMain()
        Assert.Equal("COM1", main.cmbUsbPort.Text)
        ' The expected values below say that index 3 is written to the config as COM3 and infrared
        ' index 2 to the ini as 1.
        main.cmbUsbPort.SelectedIndex = 3
        main.cmbInfraredPort.SelectedIndex = 2
        Assert.Equal("ポートの設定を変更しました。", Answer(main.btnUpdPort).Last())
        Dim config As New Xml.XmlDocument
        config.Load(mDir & "Secu2/E_Locker.exe.config")
        Assert.Equal("COM3", config.SelectSingleNode("//setting[@name='SerialPortName']/value").InnerText)
        Assert.Equal("1", stGetIni("COMM", "PORT", mDir & "Secu1/E_Locker.ini", ""))
    End Sub

    ''' <summary>
    ''' A stored board number other than the locker's: the mismatch message, nothing imported or stored. No
    ''' locker on the port: MaxRetryCnt runs of E_Locker, then the message with its exit code.
    ''' </summary>
    <Fact>
    Public Sub LockerErrorsShowTheirMessagesAndImportNothing()
        Dim main As frmMain = NewMain()
        main.cmbDoorNo_HI.SelectedIndex = 1
        tSysInfo.MaxRetryCnt = 2
        ' No socat runs yet, so the port fails and each run of E_Locker exits with 19.
        Assert.EndsWith("ErrNo=19", Answer(main.btnGetHistFromLocker_HI).Last())
        ' Two launches are logged, one per allowed retry.
        Assert.Equal(2, Array.FindAll(File.ReadAllLines(mDir & "SecureEvent.log"), Function(s) s.EndsWith("を起動しました。")).Length)

        StartLocker()
        ' Index 2 is door 3, whose stored board number SN9999 differs from the locker's SN0001.
        main.cmbDoorNo_HI.SelectedIndex = 2
        Dim texts As List(Of String) = Answer(main.btnGetHistFromLocker_HI)
        Assert.Equal("基板番号が一致しません。", texts(1))
        Assert.EndsWith("ErrNo=-1", texts(2))
        ' Door 3 keeps its stored board number and gets no company code.
        Assert.Equal("1|SN9999|", Query("SELECT DOORTYPE, BOARDNO, COMPANYCODE FROM DOORS WHERE DOORNO=3"))
        Assert.Equal("0", Query("SELECT COUNT(*) FROM OPENHISTWORK"))
    End Sub

    Private Sub DisposeLocker() Implements IDisposable.Dispose
        'SIGTERM: socat passes it on to the stand-in
        If mSocat IsNot Nothing Then Process.Start("kill", mSocat.Id.ToString()).WaitForExit()
        ' LD_PRELOAD was set for the whole test process, so it is cleared to keep later processes
        ' from inheriting it.
        Environment.SetEnvironmentVariable("LD_PRELOAD", Nothing)
        Directory.SetCurrentDirectory(mBin)
        ' Base cleanup runs last, after socat is stopped and the environment and current directory
        ' are restored.
        MyBase.Dispose()
    End Sub

End Class
