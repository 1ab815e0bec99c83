' Sets the clock of a door unit and keeps its records in step with it. subInit_TS fills the grid
' from the DOORS table, and subClockSet runs the remaining steps in a fixed order.
' bExecOpenHistory writes a parameter file naming a new CSV log, runs the external exe to export
' the open history and notes when that finished. bExecClockSet writes the second offset and runs
' the exe again to set the clock, and subLogTimeChange then shifts every log timestamp by the
' combined offset. The module fields dtOutputTm and stSecDiff carry values between these steps,
' and bUpdateSyncTime finally stores the sync time in DOORS inside a transaction.
Imports DAO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module modTS
    ''' <summary>
    ''' Set by bExecOpenHistory right after the history export returns; subLogTimeChange uses it as
    ''' the reference instant for the first log line, so the export must run before the log rewrite.
    ''' </summary>
    Private dtOutputTm As Date      '出力完了日時
    ''' <summary>
    ''' Offset in seconds, as text, between the PC clock and the entered time; it is "0" when the
    ''' current time is used. bExecClockSet writes it to the parameter file and subLogTimeChange
    ''' adds it to the log correction.
    ''' </summary>
    Private stSecDiff As String     '補正する秒数
    '---------------------------------------------------------------------
    'タイトル: 時計管理画面初期処理
    '引数    :
    '   in  :frm    呼び元フォーム
    '   out :
    'その他  :
    '---------------------------------------------------------------------
    Public Sub subInit_TS(ByRef frm As frmMain)
        Dim dat As Database
        Dim rtst As Recordset
        Dim stSQL As String
        Dim i As Integer

        ' Clears and disables the manual date/time inputs and selects the first radio button, so a
        ' new session starts in "use current time" mode.
        With frm
            .txtDate_TS.Text = ""
            .txtTime_TS.Text = ""
            .rbtnSelectTime0_TS.Checked = True
            .txtDate_TS.Enabled = False
            .txtTime_TS.Enabled = False

            '盗難防止IC装備状態一覧設定
            dat = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "\SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")
            ' Access FORMAT turns SYNCTIME into display text in the query itself, so the grid cell
            ' receives a string rather than a Date.
            stSQL = "SELECT DOORNO,BOARDNO,SERIALNO,LOTNO,NOTES,DOORTYPE," & _
                    "FORMAT(SYNCTIME,'YYYY/MM/DD HH:MM:SS') AS SYNCTIME_DISP " & _
                    "FROM DOORS"
            rtst = dat.OpenRecordset(stSQL, RecordsetTypeEnum.dbOpenDynaset)

            ' Setting RowCount to 0 empties the grid. The loop then adds one row per record, and i
            ' tracks that new row's index.
            .dgv_TS.RowCount = 0    'バインドリセット
            i = 0
            Do Until rtst.EOF
                .dgv_TS.RowCount = .dgv_TS.RowCount + 1
                '番号
                .dgv_TS.Item(0, i).Value = stChkNull(rtst.Fields("DOORNO").Value, 0)
                'イノルカー
                .dgv_TS.Item(1, i).Value = stChkNull(rtst.Fields("NOTES").Value, 1)
                '基板ID
                .dgv_TS.Item(2, i).Value = stChkNull(rtst.Fields("BOARDNO").Value, 1)
                '最終時刻設定日時
                .dgv_TS.Item(3, i).Value = stChkNull(rtst.Fields("SYNCTIME_DISP").Value, 1)

                rtst.MoveNext()
                i = i + 1
            Loop
        End With

        ' The recordset is closed before the database that owns it.
        rtst.Close()
        rtst = Nothing
        dat.Close()
        dat = Nothing
    End Sub
    '---------------------------------------------------------------------
    'タイトル: 時刻設定処理
    '引数    :
    '   in  :frm            呼び元フォーム
    '        :selectedIndex  選択されているテーブルのインデックス
    '        :rbtn           設定時刻選択用ラジオボタン
    '        :dt             設定時刻入力用日付テキスト
    '        :time           設定時刻入力用時間テキスト
    '   out :
    'その他  :
    '---------------------------------------------------------------------
    Public Sub subClockSet(ByRef frm As frmMain, ByVal selectedIndex As Short, _
                                                ByVal rbtn As RadioButton, _
                                                ByRef dt As TextBox, _
                                                ByRef time As TextBox)
        Dim iDoorNo As Short
        Dim sDoorType As Short

        ' Placeholder only; bExecOpenHistory overwrites it through its ByRef parameter with the
        ' DOORTYPE read from DOORS.
        sDoorType = 0
        ' A checked rbtn means a manually entered time. Only that mode is validated; otherwise the
        ' current PC time is used.
        If rbtn.Checked = True Then
            '【時刻を入力】
            '　入力チェック後、下記を実行
            If bInputChk(dt, time) = False Then Exit Sub
        End If
        ' The door number comes from grid column 0 of the selected row, as filled by subInit_TS.
        iDoorNo = CShort(frm.dgv_TS.Item(0, selectedIndex).Value)
        ' Each step stops the whole sequence when it returns False. subLogTimeChange and
        ' subGetOpenHistoryList return nothing, so they cannot stop it.
        If bExecOpenHistory(iDoorNo, sDoorType) = False Then Exit Sub
        MsgBox("時刻設定を行います。" & vbCrLf & _
               "USB接続状態で通信カードをかざした後、OKボタンを押してください。", MsgBoxStyle.Information, My.Application.Info.Title)
        If bExecClockSet(rbtn, dt, time, iDoorNo) = False Then Exit Sub
        ' Must follow both exe runs, because it reads E_Locker_Param.txt from the history export
        ' and dtOutputTm and stSecDiff from the two earlier steps.
        Call subLogTimeChange()
        '時刻設定完了の情報を取得する（11の2）
        Call subGetOpenHistoryList(iDoorNo, sDoorType)
        If bUpdateSyncTime(frm, iDoorNo, selectedIndex, rbtn, dt, time) = False Then Exit Sub
        MsgBox("時刻設定が完了しました。", MsgBoxStyle.Information, My.Application.Info.Title)
    End Sub
    '---------------------------------------------------------------------
    'タイトル: 設定日時入力チェック
    '引数    :
    '   in  :dt             設定時刻入力用日付テキスト
    '        :time           設定時刻入力用時間テキスト
    '   out :
    '戻り値  : 	True            :入力OK
    '     	    False           :入力エラーまたは中止
    'その他  :
    '---------------------------------------------------------------------
    Private Function bInputChk(ByRef dt As TextBox, ByRef time As TextBox) As Boolean
        ' Starts False, so every rejection branch, and a No at the confirmation, returns False.
        bInputChk = False
        ' Only catches both boxes being empty. With one box filled, the IsDate test on the
        ' combined text decides.
        If Len(dt.Text & time.Text) = 0 Then
            MsgBox("設定日時を入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            dt.Focus()
        ElseIf Not IsDate(dt.Text & " " & time.Text) Then
            MsgBox("設定日時が不正です。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            dt.Focus()
        ElseIf Math.Abs(DateDiff(DateInterval.Year, Now(), CDate(VB6.Format(dt.Text, "yyyy/mm/dd")))) > 10 Then
            MsgBox("設定日時は" & VB6.Format(Now(), "yyyy/mm/dd") & "の前後10年以内で設定してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            dt.Focus()
        Else
            If MsgBox(VB6.Format(dt.Text & " " & time.Text, "yyyy/mm/dd hh:nn:ss") & "に時計を合わせます。" & vbCrLf & _
                      "よろしいですか？", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Application.Info.Title) = MsgBoxResult.Yes Then
                dt.Text = VB6.Format(dt.Text & " " & time.Text, "yyyy/mm/dd")
                time.Text = VB6.Format(dt.Text & " " & time.Text, "hh:nn:ss")
            Else
                dt.Focus()
                Exit Function
            End If
            bInputChk = True
        End If
    End Function
    '-------------------------------------------------------------------------------
    '機能      :開錠履歴出力用のパラメータファイルを作成してexeを実行する
    'サブルーチン:なし
    '機能説明  :開錠履歴出力用のパラメータファイルを作成してexeを実行し,
    '           出力されたログファイルの存在を確認した後,
    '           入り口のタイプを取得する
    '引数      :short iDoorNo 	: 	入り口の番号
    '              sDoorType    (オプション) 入り口のタイプ
    '戻り値    :exe実行が成功した場合,True
    '           exe実行でエラーが発生した場合,False
    '-------------------------------------------------------------------------------
    Private Function bExecOpenHistory(ByVal iDoorNo As Short, _
                                      Optional ByRef sDoorType As Short = 0) As Boolean
        Const TEXTFILE As String = "E_Locker_Param.txt"

        Dim iFile As Short          '変換対象ファイル番号
        Dim rtrn As Integer
        Dim strFullPath As String
        Dim strLogName As String

        Dim dt As DAO.Database
        Dim rd As DAO.Recordset
        Dim stSQL As String

        Dim strFilePath As String = tSysInfo.DefaultLogDir & TEXTFILE
        Dim sFile(7) As String
        Dim stErrMsg As String
        Dim iErrTyp As Short

        bExecOpenHistory = False
        'フォルダがなければ作成
        If Dir(tSysInfo.DefaultLogDir & CStr(iDoorNo), FileAttribute.Directory) = "" Then
            MkDir(tSysInfo.DefaultLogDir & CStr(iDoorNo))
        End If

        'テキストファイル作成
        sFile(0) = tSysInfo.DefaultLogDir
        ' Builds the log path from the door number, the current date and HHNNSS. For door 3 at
        ' 14:05:09 the name ends in "3\", then the date, then "140509_3_E_Locker_Log.csv", so runs
        ' in different seconds never share a name.
        sFile(1) = CStr(iDoorNo)
        sFile(2) = "\"
        sFile(3) = VB6.Format(Today(), "YYYYMMDD")
        sFile(4) = VB6.Format(TimeOfDay(), "HHNNSS")
        sFile(5) = "_"
        sFile(6) = CStr(iDoorNo)
        sFile(7) = "_E_Locker_Log.csv"
        strLogName = Join(sFile, "")

        iFile = CShort(FreeFile())
        ' The parameter file holds two lines: the command, then the log path. subLogTimeChange
        ' reads the second line back to find the log to rewrite.
        FileOpen(iFile, strFilePath, OpenMode.Output)
        PrintLine(iFile, CMD_HIST_GET) '開錠履歴出力
        PrintLine(iFile, strLogName)
        FileClose(iFile)

        strFullPath = stAddQuotesToFN(strFilePath)

        'exe実行
        rtrn = lRunExe(strFullPath, iDoorNo, True)
        If rtrn <> 0 Then
            MsgBox(tSysInfo.exePath & "の実行でエラーが発生しました。" & vbCrLf & _
                   "ErrNo=" & CStr(rtrn), MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Exit Function
        End If

        ' Recorded right after the exe returns and before the existence check. subLogTimeChange
        ' treats this instant as when the log's first line was read from the unit.
        dtOutputTm = Now()
        ''出力ファイル存在チェック
        If Dir(strLogName, FileAttribute.Normal) = "" Then
            MsgBox(strLogName & "が存在しません。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            stErrMsg = strLogName & "が存在しません。"
            iErrTyp = 1
            Call subOutputLog(stErrMsg, iErrTyp)
            Exit Function
        End If

        dt = Nothing
        rd = Nothing
        ' Finally closes the recordset and database even if the lookup throws. The exception
        ' itself is not caught here and passes to the caller.
        Try
            '入り口のタイプを取得する
            stSQL = "SELECT DOORTYPE FROM DOORS WHERE DOORNO=" & stSqlStrChk(iDoorNo, 0)
            dt = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", _
                                                        False, True, "MS Access;pwd=YOUR_DB_PASSWORD")
            rd = dt.OpenRecordset(stSQL, RecordsetTypeEnum.dbOpenSnapshot)
            ' Only the first matching row is read. The value goes back to subClockSet through the
            ' ByRef parameter.
            sDoorType = CShort(stChkNull(rd.Fields("DOORTYPE").Value, 0))
        Finally
            If IsNothing(rd) = False Then
                rd.Close()
                rd = Nothing
            End If
            If IsNothing(dt) = False Then
                dt.Close()
                dt = Nothing
            End If
        End Try

        bExecOpenHistory = True
    End Function
    '-------------------------------------------------------------------------------
    '機能      :時刻設定用のパラメータファイルを作成してexeを実行する
    'サブルーチン:なし
    '機能説明  :設定時刻と現在時刻の差分（秒）をパラメータファイルに出力し,
    '           時刻設定のexeを実行する
    '引数      :short iDoorNo 	: 	入り口の番号
    '              rbtn          設定時刻選択用ラジオボタン
    '              dt            設定時刻入力用日付テキスト
    '              time          設定時刻入力用時間テキスト
    '戻り値    :exe実行が成功した場合,True
    '           exe実行でエラーが発生した場合,False
    '-------------------------------------------------------------------------------
    Private Function bExecClockSet(ByVal rbtn As RadioButton, _
                                   ByVal dt As TextBox, _
                                   ByVal time As TextBox, _
                                   ByVal iDoorNo As Short) As Boolean
        Const TEXTFILE As String = "時刻設定.txt"

        Dim iFile As Short          '変換対象ファイル番号
        Dim rtrn As Integer
        Dim strFullPath As String

        Dim strFilePath As String = tSysInfo.DefaultLogDir & TEXTFILE

        bExecClockSet = False
        ' Reset on every call so a previous manual offset never carries into a current-time run.
        stSecDiff = "0"
        If rbtn.Checked = True Then
            '時刻入力指定の場合のみ補正秒数を計算
            stSecDiff = CStr(DateDiff(DateInterval.Second, Now(), CDate(dt.Text & " " & time.Text)))
        End If

        'テキストファイル作成
        iFile = CShort(FreeFile())
        ' Written to its own file, so E_Locker_Param.txt from the history export stays intact for
        ' subLogTimeChange.
        FileOpen(iFile, strFilePath, OpenMode.Output)
        PrintLine(iFile, CMD_CLOCK_SET) '時刻設定
        PrintLine(iFile, stSecDiff) '実行日付と設定日付の差分（秒）
        FileClose(iFile)

        strFullPath = stAddQuotesToFN(strFilePath)

        'exe実行
        rtrn = lRunExe(strFullPath, iDoorNo, True)
        If rtrn <> 0 Then
            MsgBox(tSysInfo.exePath & "の実行でエラーが発生しました。" & vbCrLf & _
                   "ErrNo=" & CStr(rtrn), MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Exit Function
        End If

        bExecClockSet = True
    End Function
    '---------------------------------------------------------------------
    'タイトル: ログファイルの時刻修繕処理
    '機能　　: 直近で出力されたログファイルの時刻を
    '　　　　　時刻設定で入力された時刻に修繕する
    '引数    :
    '   in  :
    '   out :
    'その他  :
    '---------------------------------------------------------------------
    Private Sub subLogTimeChange()
        Dim dtSetTm As Date     '時刻設定日時
        Dim iBCKFile As Short   '変換対象ファイル番号
        Dim iRow As Short       '書き込み行数
        Dim iRWFile As Short    '結果ファイル番号
        Dim stData As String        '出力ファイル行読込
        Dim strLogName As String    '出力ファイル名
        Dim stDiffSec As String     '補正秒数
        Dim stTime As String        'CSVのHH:NN:SS
        Dim stParam() As String     'パラメータ
        Dim stDate As String        'CSVのYYYY/MM/DD

        ' Reads the log path from the parameter file written by bExecOpenHistory; the first line
        ' (the command) is skipped.
        strLogName = tSysInfo.DefaultLogDir & "E_Locker_Param.txt"
        'パラメタ用テキストファイル読込
        iBCKFile = CShort(FreeFile())
        FileOpen(iBCKFile, strLogName, OpenMode.Input)
        stData = LineInput(iBCKFile)                'ヘッダー部分1行目はスキップする
        strLogName = LineInput(iBCKFile)            '2行目にログファイルのパス
        FileClose(iBCKFile)

        ''出力ファイルのバックアップを作成する
        FileCopy(strLogName, strLogName & ".back")

        iBCKFile = CShort(FreeFile())
        FileOpen(iBCKFile, strLogName & ".back", OpenMode.Input)
        iRWFile = CShort(FreeFile())
        FileOpen(iRWFile, strLogName, OpenMode.Output)
        Erase stParam
        stData = LineInput(iBCKFile)
        stParam = Split(stData, ",")
        ' The first log line carries its date in fields 5–7 and its time in fields 8–10, unlike
        ' the data rows, which start at field 0.
        stDate = Trim(stParam(5)) & "/" & Trim(stParam(6)) & "/" & Trim(stParam(7))
        stTime = Trim(stParam(8)) & ":" & Trim(stParam(9)) & ":" & Trim(stParam(10))

        '補正秒数 = 出力完了日時 - ログ1行目の日付時刻 + 時刻設定の補正秒数
        stDiffSec = CStr(DateDiff(DateInterval.Second, CDate(VB6.Format(stDate & " " & stTime, "yyyy/mm/dd hh:nn:ss")), dtOutputTm) + Val(stSecDiff))
        'printLineのタグをつけていないヘッダー部分の読込み、書き込み
        '0行目からヘッダー行を取り出す
        PrintLine(iRWFile, stData)

        ' Copies further header lines unchanged, up to the ReadCsvHead count in the ini file. With
        ' the default "1", the loop body never runs.
        For iRow = 2 To CShort(stGetIni("SYSTEMINFO", "ReadCsvHead", tSysInfo.AppPath & "SecureStorage.ini", "1"))
            stData = LineInput(iBCKFile)
            PrintLine(iRWFile, stData)
        Next
        Do Until EOF(iBCKFile)
            Erase stParam
            stData = LineInput(iBCKFile)
            stParam = Split(stData, ",")
            ' Rows whose second field is "00" are copied as they are. Every other row has its
            ' timestamp shifted, and needs at least ten fields.
            If stParam(1) <> "00" Then
                stDate = Trim(stParam(0)) & "/" & Trim(stParam(1)) & "/" & Trim(stParam(2))
                stTime = Trim(stParam(3)) & ":" & Trim(stParam(4)) & ":" & Trim(stParam(5))
                'ログの日時に補正秒数を加算する
                dtSetTm = CDate(VB6.Format(DateAdd(DateInterval.Second, CDbl(stDiffSec), CDate(VB6.Format(stDate & " " & stTime, "yyyy/mm/dd hh:nn:ss"))), ""))

                '---------------------------------------------------------------------
                '時計設定及び開錠操作時刻履歴ファイルに設定時刻への編集を行う
                PrintLine(iRWFile, VB6.Format(dtSetTm, "yyyy") & "," & _
                                   VB6.Format(dtSetTm, "mm") & "," & _
                                   VB6.Format(dtSetTm, "dd") & "," & _
                                   VB6.Format(dtSetTm, " hh") & "," & _
                                   VB6.Format(dtSetTm, "nn") & "," & _
                                   VB6.Format(dtSetTm, "ss") & "," & _
                                   stParam(6) & "," & _
                                   stParam(7) & "," & _
                                   stParam(8) & "," & _
                                   stParam(9))
            Else
                PrintLine(iRWFile, stData)
            End If
        Loop

        FileClose(iRWFile)
        FileClose(iBCKFile)
        ' The backup is removed only after both files are closed.
        Kill(strLogName & ".back") 'テキストファイル削除
    End Sub
    '---------------------------------------------------------------------
    'タイトル: 時刻設定
    '引数    :
    '   in  :frm            更新対象フォーム
    '        :iDoorNo        対象ドア番号
    '        :selectedIndex  選択されているテーブルのインデックス
    '        :rbtn           設定時刻選択用ラジオボタン
    '        :dt             設定時刻入力用日付テキスト
    '        :time           設定時刻入力用時間テキスト
    '   out :
    '戻り値  : 	True            :設定OK
    '     	    False           :エラー発生
    'その他  :
    '---------------------------------------------------------------------
    Private Function bUpdateSyncTime(ByRef frm As frmMain, _
                                     ByVal iDoorNo As Short, _
                                     ByVal selectedIndex As Short, _
                                      ByVal rbtn As RadioButton, _
                                      ByVal dt As TextBox, _
                                      ByVal time As TextBox) As Boolean
        ' Tracks whether a transaction is open, so the error handler rolls back only between
        ' BeginTrans and CommitTrans.
        Dim bTransFlg As Boolean = False
        On Error GoTo ERROR_

        Dim wsE As Workspace
        Dim [datE] As Database
        Dim rstE As Recordset
        Dim stSQL As String

        bUpdateSyncTime = False

        'トランザクション開始
        wsE = DAODBEngine_definst.Workspaces(0)
        [datE] = wsE.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")
        wsE.BeginTrans()
        bTransFlg = True

        ' Manual mode stores the entered, normalised date-time through stSqlStrChk. Otherwise
        ' Access NOW sets the database's current time.
        If rbtn.Checked = True Then
            'レコード更新
            stSQL = "UPDATE DOORS " & _
                    "SET SYNCTIME = " & _
                    stSqlStrChk(dt.Text & " " & time.Text, 4) & _
                    " WHERE DOORNO = " & stSqlStrChk(iDoorNo, 0)
        Else
            'レコード更新
            stSQL = "UPDATE DOORS " & _
                    "SET SYNCTIME = " & _
                    "NOW" & _
                    " WHERE DOORNO = " & stSqlStrChk(iDoorNo, 0)
        End If
        ' dbFailOnError makes a failed update raise an error. Control jumps to ERROR_, which rolls
        ' back and returns False without a message.
        [datE].Execute(stSQL, RecordsetOptionEnum.dbFailOnError)
        wsE.CommitTrans(0)
        bTransFlg = False

        'データを再取得してテキストボックスに表示
        stSQL = "SELECT SYNCTIME FROM DOORS " & _
                "WHERE DOORNO = " & stSqlStrChk(iDoorNo, 0)
        ' Reads the stored value back after the commit, so the grid shows what DOORS actually
        ' holds rather than the input text.
        rstE = [datE].OpenRecordset(stSQL, RecordsetTypeEnum.dbOpenDynaset)

        With frm
            .dgv_TS.Item(4, selectedIndex).Value = rstE.Fields("SYNCTIME").Value
        End With

        rstE.Close()
        rstE = Nothing
        [datE].Close()
        [datE] = Nothing
        wsE.Close()
        wsE = Nothing

        bUpdateSyncTime = True
        Exit Function

        'エラー処理
ERROR_:
        ' Shared cleanup for failures at any point; only objects that were already assigned are
        ' closed.
        If IsNothing(rstE) = False Then
            rstE.Close()
            rstE = Nothing
        End If
        If IsNothing([datE]) = False Then
            [datE].Close()
            [datE] = Nothing
        End If
        If IsNothing(wsE) = False Then
            If bTransFlg = True Then wsE.Rollback()
            wsE.Close()
            wsE = Nothing
        End If
    End Function

End Module
