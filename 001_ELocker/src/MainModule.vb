Imports System.IO
Imports System.Threading
Imports DortaRex

''' <summary>
''' E_Locker.exe の開始点。引数のパラメータファイル(1行目 コマンドコード、2行目 パスまたは値)に従って
''' シリアルポートの錠と通信し、結果を ExitCode で返す。
''' </summary>
Friend Module MainModule
    ''' <summary>
    ''' Reads a two-line parameter file, checks it, opens the serial port from the application
    ''' settings and runs one lock operation, turning each outcome into an ExitCode for Main. Every
    ''' operation is a chain of Send calls. Send starts an asynchronous send on mPort and blocks on
    ''' mDone until the port's completion event has stored its arguments in mResult, so commands go
    ''' out strictly one at a time. The read operations first fetch the header values, then page
    ''' through records with a first flag until the lock answers with another response type, and
    ''' only then write the CSV file.
    ''' </summary>
    Private WithEvents mPort As SecPort
    ''' <summary>
    ''' Send resets this before each command, so a completion signal left over from an earlier
    ''' command cannot release the next wait.
    ''' </summary>
    Private mDone As New AutoResetEvent(False)
    ''' <summary>
    ''' The completion handler writes this before it signals mDone, and Send reads it only after a
    ''' successful wait; each command overwrites the previous result.
    ''' </summary>
    Private mResult As SendCompletedEventArgs

    ''' <summary>錠がエラーまたは解釈できない応答を返した</summary>
    Private Class ComErrorException
        Inherits Exception
    End Class

    ''' <summary>Environment.Exit で終える。Mono では Main から戻ると、待機中のスレッドプールのスレッドを最大1分待ってから終了することがある</summary>
    Public Sub Main(ByVal args() As String)
        Environment.Exit(Run(args))
    End Sub

    Private Function Run(ByVal args() As String) As Integer
        Dim lines() As String
        Dim code As Integer
        Dim seconds As Long

        'パラメータファイル読込
        If args.Length < 1 OrElse Not File.Exists(args(0)) Then
            Return ExitCode.ParamFileNotFound
        End If
        Try
            lines = File.ReadAllLines(args(0), System.Text.Encoding.Default)
        Catch ex As Exception
            Return ExitCode.ParamFileAccessError
        End Try
        Try
            ' The code is parsed as base 16, so the line "1000" gives &H1000 (4096); a non-hex
            ' line throws and is reported as an invalid parameter.
            code = Convert.ToInt32(lines(0).Trim, 16)
            ' Only the clock command needs a number; "30" sets the lock 30 seconds ahead of the
            ' local clock, and a negative value sets it behind.
            If code = &H2000 Then seconds = Long.Parse(lines(1).Trim)
            ' The emptiness test runs for every code, so each command needs a second line; a
            ' one-line file throws IndexOutOfRangeException, which the Catch below also maps to an
            ' invalid parameter.
            If lines(1).Trim = "" OrElse Array.IndexOf(New Integer() {&H1000, &H1100, &H3200, &H2000}, code) < 0 Then
                Return ExitCode.ParamFileInvalidParameter
            End If
        Catch ex As Exception
            Return ExitCode.ParamFileInvalidParameter
        End Try

        'ポート接続
        mPort = New SecPort
        Try
            mPort.PortName = My.MySettings.Default.SerialPortName
            mPort.Parity = My.MySettings.Default.SerialParity
            mPort.DataBits = My.MySettings.Default.SerialDataBits
            mPort.StopBits = My.MySettings.Default.SerialStopBits
            mPort.Open()
        Catch ex As Exception
            ' The Finally that closes the port belongs to the next Try, so a failed Open returns
            ' here without a Close.
            Return ExitCode.ComSettingError
        End Try

        Try
            Select Case code
                Case &H1000 '入退室記録読込
                    GetUserLog(lines(1).Trim)
                Case &H1100 'ユーザーID読込
                    GetUserId(lines(1).Trim)
                Case &H3200 'ユーザーID書込
                    SetUserId(lines(1).Trim)
                Case &H2000 '時刻合わせ(現在時刻＋秒数)
                    ' The target time comes from the local clock when the command is built, so the
                    ' time spent waiting for the reply is not added.
                    Send(Of SecResponse.IResponse)(SecCommandBuilder.CreateUserSetDateAndTime(Now.AddSeconds(seconds)))
            End Select
            Return ExitCode.Success
        Catch ex As TimeoutException
            ' The specific catches must come before the Exception catch, or timeouts and lock
            ' errors would be reported as ExitCode.Error.
            Return ExitCode.ComTimeout
        Catch ex As ComErrorException
            Return ExitCode.ComError
        Catch ex As Exception
            Return ExitCode.Error
        Finally
            mPort.Close()
        End Try
    End Function

    ''' <summary>入退室記録を先頭から応答が尽きるまで読み、path へ書く</summary>
    Private Sub GetUserLog(ByVal path As String)
        Dim userLog As New Log
        Dim first As Boolean = True
        ReadCtrlParam(userLog.CtrlParam)
        userLog.LastUpdate = ReadClock()
        Do
            Dim r As SecResponse.IResponse = Send(Of SecResponse.IResponse)(SecCommandBuilder.CreateUserGetUserLog(first, LogType.System Or LogType.Card Or LogType.Key Or LogType.Door Or LogType.Other))
            first = False
            ' Both alternative record forms are brought to UserResponse_GetUserLog, so the single
            ' record path below can read them.
            If TypeOf r Is SecResponse.UserResponse_GetUserLog3 Then r = CType(CType(r, SecResponse.UserResponse_GetUserLog3), SecResponse.UserResponse_GetUserLog)
            If TypeOf r Is SecResponse.UserResponse_GetUserLog2 Then r = CType(CType(r, SecResponse.UserResponse_GetUserLog2), SecResponse.UserResponse_GetUserLog)
            '記録のない応答で終わり
            If Not TypeOf r Is SecResponse.UserResponse_GetUserLog Then Exit Do
            Dim rec As SecResponse.UserResponse_GetUserLog = r
            Dim item As New LogItem
            ' LogDate counts seconds from constDateBase; 3600 gives one hour after that base.
            item.DateTime = constDateBase.AddSeconds(rec.LogDate)
            item.Number = rec.EventNumber
            item.CardType = rec.CardType
            item.KeyStatus = rec.KeyState
            item.Cardid = New Cardid(rec.Id)
            userLog.Items.Add(item)
        Loop
        ' This is reached only when the loop ends normally; an exception while paging goes up to
        ' Run, and no partial file is saved.
        userLog.SaveCsv(path, Log.LogFileType.User)
    End Sub

    ''' <summary>登録されているユーザーIDを読み、path へ書く</summary>
    Private Sub GetUserId(ByVal path As String)
        Dim ids As New UserId
        Dim first As Boolean = True
        ' This must run before the loop, because records in the older format take their mode and
        ' size from these lock-wide values.
        ReadCtrlParam(ids.CtrlParam)
        ids.LastUpdate = ReadClock()
        Do
            Dim r As SecResponse.IResponse = Send(Of SecResponse.IResponse)(SecCommandBuilder.CreateUserGetUserId(first))
            first = False
            If TypeOf r Is SecResponse.UserResponse_GetUserId2 Then
                Dim rec As SecResponse.UserResponse_GetUserId2 = r
                ids.Items.Add(New UserIdItem(New Cardid(rec.Id), rec.IdMode, rec.IdSize))
                If rec.Last <> 0 Then Exit Do
            ElseIf TypeOf r Is SecResponse.UserResponse_GetUserId Then
                Dim rec As SecResponse.UserResponse_GetUserId = r
                ' UserIdItem checks the size against the mode, so a FelicaId header with a size
                ' other than 8 throws ArgumentOutOfRangeException, and Run reports ExitCode.Error.
                ids.Items.Add(New UserIdItem(New Cardid(rec.Id), ids.CtrlParam.IdMode, ids.CtrlParam.IdSize))
                If rec.Last <> 0 Then Exit Do
            Else
                'IDのない応答で終わり
                Exit Do
            End If
        Loop
        ids.SaveCsv(path)
    End Sub

    ''' <summary>path のユーザーID一覧で錠の登録を置き換える</summary>
    Private Sub SetUserId(ByVal path As String)
        Dim ids As New UserId
        Dim lines() As String = File.ReadAllLines(path, System.Text.Encoding.Default)
        Dim temp As String = System.IO.Path.GetTempFileName()
        'SecureStorage はシリアル番号の行(2行目)に "###..." を書くので、空にして読む
        lines(1) = ""
        File.WriteAllLines(temp, lines, System.Text.Encoding.Default)
        Try
            ids.LoadCsv(temp)
        Finally
            File.Delete(temp)
        End Try
        ' The lock is cleared only after the whole file has parsed, so a bad file leaves its
        ' registrations unchanged; a failure in the loop leaves only the IDs sent so far.
        Send(Of SecResponse.IResponse)(SecCommandBuilder.CreateUserClearUserIdAll())
        For Each item As UserIdItem In ids.Items
            Send(Of SecResponse.IResponse)(SecCommandBuilder.CreateUserSetUserId(item.Cardid, item.IdSize, item.IdMode))
        Next
    End Sub

    ''' <summary>ファイルの見出しに書く錠の企業番号・ID運用モード・IDサイズ・シリアル番号</summary>
    Private Sub ReadCtrlParam(ByVal p As CtrlParam)
        p.CtrlCompanyCode = ReadParam(SecCommandBuilder.ParameterNumber.CtrlCompanyCode)
        p.IdMode = ReadParam(SecCommandBuilder.ParameterNumber.IdMode)
        p.IdSize = ReadParam(SecCommandBuilder.ParameterNumber.IdSize)
        ' The serial number is decoded as ASCII and its trailing NUL padding is removed.
        p.SerialNumber = System.Text.Encoding.ASCII.GetString(Send(Of SecResponse.UserResponse_GetSerialNumber)(SecCommandBuilder.CreateUserGetSerialNumber()).SerialNumber).TrimEnd(ChrW(0))
    End Sub

    Private Function ReadParam(ByVal number As SecCommandBuilder.ParameterNumber) As UInteger
        Return Send(Of SecResponse.UserResponse_GetParam)(SecCommandBuilder.CreateUserGetCtrlParam(number)).ParamData
    End Function

    ''' <summary>錠の時計</summary>
    Private Function ReadClock() As DateTime
        Return constDateBase.AddSeconds(Send(Of SecResponse.UserResponse_GetDateAndTime)(SecCommandBuilder.CreateUserGetDateAndTime()).DateTimeCount)
    End Function

    ''' <summary>コマンドを送り、応答を待って T として返す</summary>
    Private Function Send(Of T As SecResponse.IResponse)(ByVal b As SecCommandBuilder) As T
        mDone.Reset()
        mPort.SendAsync(New SecCommand(b.CommandType, SecCommandBuilder.GetBytes(b.Command)))
        ' The wait lasts at most 120000 ms, two minutes. OrElse short-circuits, so mResult is not
        ' read after an expired wait, and a TimeoutException reported by the port maps to the same
        ' exception.
        If Not mDone.WaitOne(120000) OrElse TypeOf mResult.Error Is TimeoutException Then
            Throw New TimeoutException
        End If
        ' A reply of another type than T fails here; for example, asking for UserResponse_GetParam
        ' and receiving a clock reply raises ComErrorException.
        If mResult.Error IsNot Nothing OrElse mResult.Cancelled OrElse mResult.Response Is Nothing _
            OrElse Not TypeOf mResult.Response.Command Is T _
            OrElse mResult.Response.Command.Error <> SecCommandBuilder.CommandError.Success Then
            Throw New ComErrorException
        End If
        Return DirectCast(mResult.Response.Command, T)
    End Function

    Private Sub mPort_SendCompletedEventHandler(ByVal sender As Object, ByVal e As SendCompletedEventArgs) Handles mPort.SendCompletedEventHandler
        mResult = e
        ' mResult is stored before Set, so the Send that is waiting sees this command's arguments.
        mDone.Set()
    End Sub
End Module
