Imports System.Diagnostics
Imports DortaRex

''' <summary>
''' Runs E_Locker.exe as SecureStorage does (a process with a parameter file) against the locker stand-in,
''' which socat joins to a pty named in E_Locker.exe.config.
''' </summary>
Public Class ELockerTests
    Implements IDisposable

    Private ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly mBin As String = AppDomain.CurrentDomain.BaseDirectory
    Private mSocat As Process

    Private Const Id1 As String = "0123456789ABCDEF0000000000000000"
    Private Const Id2 As String = "11112222333344440000000000000000"

    Public Sub New()
        Directory.CreateDirectory(mDir)
        File.Copy(Path.Combine(mBin, "E_Locker.exe"), Path.Combine(mDir, "E_Locker.exe"))
        File.Copy(Path.Combine(mBin, "DortaRex.dll"), Path.Combine(mDir, "DortaRex.dll"))
        File.WriteAllText(Path.Combine(mDir, "E_Locker.exe.config"),
            File.ReadAllText(Path.Combine(mBin, "E_Locker.exe.config")).Replace("<value>COM1</value>", "<value>" & Tty & "</value>"))
        File.WriteAllLines(StateFile, {"clock=-60", "serial=SN0001", "company=0x12AB", "idmode=0", "idsize=8",
            "id=" & Id1 & ",8,0", "id=" & Id2 & ",8,0",
            "log=2024/01/02 03:04:05,0x0200,6,1," & Id1, "log=2024/02/03 04:05:06,0x0400,6,2," & Id2})
    End Sub

    Private ReadOnly Property Tty As String
        Get
            Return Path.Combine(mDir, "tty")
        End Get
    End Property

    Private ReadOnly Property StateFile As String
        Get
            Return Path.Combine(mDir, "state.txt")
        End Get
    End Property

    ''' <summary>socat joins a pty to the stand-in (or to another command).</summary>
    Private Sub StartLocker(Optional ByVal command As String = Nothing)
        If command Is Nothing Then command = "mono " & Path.Combine(mBin, "LockerStandIn.exe") & " " & StateFile
        mSocat = AppFolderTest.StartSocat(Tty, command)
    End Sub

    ''' <summary>Writes the parameter file and runs E_Locker.exe with it; returns the exit code.</summary>
    Private Function Run(ByVal ParamArray lines() As String) As Integer
        Dim param As String = Path.Combine(mDir, "E_Locker_Param.txt")
        File.WriteAllLines(param, lines)
        Return RunWith(param)
    End Function

    Private Function RunWith(ByVal param As String) As Integer
        Dim root As String = mBin
        Do Until File.Exists(Path.Combine(root, "SecureStorageSuite.sln"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(mDir, "E_Locker.exe") & """ """ & param & """")
        psi.UseShellExecute = False
        psi.EnvironmentVariables("LD_PRELOAD") = Path.Combine(root, "stubs", "native", "libmonohelper.so")
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            Assert.True(p.WaitForExit(60000))
            Return p.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub GetUserLogWritesTheLockersRecords()
        StartLocker()
        Dim file As String = Path.Combine(mDir, "log.csv")
        Assert.Equal(0, Run("0x1000", file))
        Dim l As New Log
        l.LoadCsv(file, Log.LogFileType.User)
        Assert.Equal("SN0001", l.CtrlParam.SerialNumber)
        Assert.Equal(&H12AB, CInt(l.CtrlParam.CtrlCompanyCode))
        Assert.Equal(8, CInt(l.CtrlParam.IdSize))
        Assert.InRange((Now.AddSeconds(-60) - l.LastUpdate).TotalSeconds, -1, 10)
        Assert.Equal(2, l.Items.Count)
        Assert.Equal(New DateTime(2024, 2, 3, 4, 5, 6), l.Items(1).DateTime)
        Assert.Equal(LogNumber.KeyOpen, l.Items(1).Number)
        Assert.Equal(KeyStatus.Close, l.Items(1).KeyStatus)
        Assert.Equal(New Cardid(New Byte() {&H11, &H11, &H22, &H22, &H33, &H33, &H44, &H44, 0, 0, 0, 0, 0, 0, 0, 0}), l.Items(1).Cardid)
    End Sub

    <Fact>
    Public Sub GetUserIdWritesTheRegisteredIds()
        StartLocker()
        Dim file As String = Path.Combine(mDir, "temp.csv")
        Assert.Equal(0, Run("0x1100", file))
        Dim ids As New UserId
        ids.LoadCsv(file)
        Assert.Equal("SN0001", ids.CtrlParam.SerialNumber)
        Assert.Equal(2, ids.Items.Count)
        Assert.Equal(Id1, BitConverter.ToString(ids.Items(0).Cardid.ToByteArray()).Replace("-", ""))
        Assert.Equal(Id2, BitConverter.ToString(ids.Items(1).Cardid.ToByteArray()).Replace("-", ""))
    End Sub

    ''' <summary>The ID file in the layout SecureStorage writes (spaces in the header, "###" lines).</summary>
    <Fact>
    Public Sub SetUserIdReplacesTheLockersIds()
        StartLocker()
        Dim file As String = Path.Combine(mDir, "temp.csv")
        IO.File.WriteAllLines(file, {"2, 0x0000, 0x0001, 0x00, 8, 2024,05,06, 07,08,09", "###############", "###############",
            "0xAABBCCDDEEFF00110000000000000000", "0x" & Id2})
        Assert.Equal(0, Run("0x3200", file))
        Dim state() As String = IO.File.ReadAllLines(StateFile)
        Assert.Equal({"id=AABBCCDDEEFF00110000000000000000,8,0", "id=" & Id2 & ",8,0"}, Array.FindAll(state, Function(s) s.StartsWith("id=")))
    End Sub

    <Fact>
    Public Sub SetClockMovesTheLockersClock()
        StartLocker()
        Assert.Equal(0, Run("0x2000", "3600"))
        Dim clock As String = Array.Find(IO.File.ReadAllLines(StateFile), Function(s) s.StartsWith("clock="))
        Assert.InRange(CLng(clock.Substring(6)), 3598L, 3602L)
    End Sub

    ''' <summary>
    ''' The clock reply with a bad checksum, with a wrong byte for ETX, or cut short (and the locker silent until
    ''' the second NACK, sent when the response timer runs out) is asked for again with NACK; the locker's reply
    ''' sent then completes the command.
    ''' </summary>
    <Theory, InlineData("\003\010", 1), InlineData("\004\007", 1), InlineData("", 2)>
    Public Sub BadRepliesAreAskedForAgain(ByVal frameEnd As String, ByVal nacks As Integer)
        Dim script As String = Path.Combine(mDir, "locker.sh")
        ' After the 12-byte request: ACK, then STX, type 1, length 4, command 1, error 0, ETX and BCC 07.
        File.WriteAllText(script, "head -c 12 >/dev/null; printf '\006\002\001\000\004\000\001\000\000" & frameEnd &
            "'; head -c " & nacks & " >/dev/null; printf '\002\001\000\004\000\001\000\000\003\007'; cat >/dev/null")
        StartLocker("sh " & script)
        Assert.Equal(0, Run("0x2000", "0"))
    End Sub

    <Fact>
    Public Sub ParamFileErrorsExitWithTheirCodes()
        Assert.Equal(1, RunWith(Path.Combine(mDir, "none.txt")))
        Assert.Equal(3, Run("0x9999", Path.Combine(mDir, "x.csv")))
        Assert.Equal(3, Run("0x1000"))
        Assert.Equal(3, Run("0x2000", "soon"))
    End Sub

    <Fact>
    Public Sub PortErrorsExitWithTheirCodes()
        Assert.Equal(19, Run("0x2000", "0"))
        StartLocker("sleep 60")
        Assert.Equal(20, Run("0x2000", "0"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        'SIGTERM: socat passes it on to the command it runs
        If mSocat IsNot Nothing Then Process.Start("kill", mSocat.Id.ToString()).WaitForExit()
        Directory.Delete(mDir, True)
    End Sub
End Class
