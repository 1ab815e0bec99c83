' Shared helpers for a desktop app that reads settings from INI and XML files, keeps them in the
' global tSysInfo and tSSFCInfo records, and uses them to log, reach the Access database through
' DAO, fill combo boxes, read contactless cards, and run an external executable per door.
' subGetSystemInfo has to run first, because most other routines build paths from tSysInfo.AppPath
' and DefaultLogDir, and subOutputLog filters by EventLogLevel. lRunExe chains several of these
' helpers: it reads the DOORS row, launches the executable, retries on a nonzero exit code, checks
' a parameter file the executable leaves behind, and writes any missing DOORS columns back in one
' transaction. The grid helpers at the end map combo-box cell values to display names through
' event handlers.
Imports Microsoft.VisualBasic.Compatibility
Imports System.Xml

Module basCommon
    '**********************************************************************
    '* Iniファイルの値を返す
    '**********************************************************************
    '   stSname   - セクション名
    '   stIname   - Iniファイル項目名
    '   stIniFile - Iniファイル名
    '   stDefault - デフォルト値
    '**********************************************************************
    Function stGetIni(ByRef stSname As String, ByRef stIname As String, ByRef stIniFile As String, Optional ByRef stDefault As String = "") As String
        ' Returns the value of key stIname in section stSname of stIniFile, or stDefault when the
        ' API falls back to it; the ByRef parameters are never changed here.
        Dim stRet As String    'Iniファイルから読込んだ値
        Dim lolen As Short     'Iniから取得した値の長さ
        Dim loret As Short     'Iniから取得した値の長さ
        Dim iStartPos As Short   'InStr関数戻り値格納用
        Dim iEndPos As Short     'InStr関数戻り値格納用

        stGetIni = "" '関数の値は常にIniファイルの値で返す
        ' The API writes into this preset 255-character buffer, so longer values are cut to fit
        ' and the buffer size is passed as the limit.
        stRet = New String(Chr(0), 255)

        lolen = 0
        loret = 0

        ' The return value is the number of characters copied. It is 0 only when nothing was
        ' copied, for example a missing key with an empty default, and in that case the function
        ' keeps its initial "".
        loret = GetPrivateProfileStringA(stSname, stIname, stDefault, stRet, Len(stRet), stIniFile)

        '指定キーの値が存在する場合、Cでは以降の値もくっついてきてしまうため
        'Stringの値をCharに変換を行いNULLのindexを取得、そのindex-1文字になるまでMID$関数で
        '切取り値を返します
        If loret <> 0 Then stGetIni = Left(stRet, InStr(stRet, Chr(0)) - 1)

    End Function

    '***************************************************************************************
    '* Iniファイル書込み関数
    '* In :stSname    - セクション名
    '*     stLname    - Iniのキー項目名
    '*     stBuf      - 書込み用バッファー
    '*     stIniFile  - Iniファイル名
    '* Out: なし
    '* Ret:   0 - NG
    '*     :  0以外 - OK
    '***************************************************************************************
    Function iSetIni(ByRef stSname As String, ByRef stLname As String, ByRef stBuf As String, ByRef stIniFile As String) As Short
        Dim iRet As Integer           'Function戻り値
        ' Returns 1 when the API reports success and 0 when it returns 0, so callers can test the
        ' result as a Boolean.
        iRet = WritePrivateProfileString(stSname, stLname, stBuf, stIniFile)
        If iRet = 0 Then iSetIni = 0 : Exit Function
        iSetIni = 1
    End Function

    '***************************************************************************************
    '* Ini、Xmlファイルから自アプリ設定値を読込み、グルーバル変数に退避
    '* In :なし
    '* Out:なし
    '* Ret:なし
    '***************************************************************************************
    Sub subGetSystemInfo()
        ' Many of these locals are never read; only the settings assigned below matter.
        Dim i As Short
        Dim loSName, loLName, loBuf, loFile As String
        Dim lookup As String
        Dim stWork, stStModeWork As String
        Dim iWork, iStMode As Short
        Dim iRet, iWRet As Integer
        Dim strRetVal As String
        'FC系定数
        Dim stSystemCodeWork, stServiceCodeWork As String
        'FC
        Dim iloop As Short
        Dim iStartCnt, iEndCnt, iloops As Short
        Dim strFcIniSecName As String

        'アプリケーションパス取得
        tSysInfo.AppPath = Application.StartupPath
        ' The path always ends in a backslash, so every later "AppPath & file" concatenation forms
        ' a valid path.
        If Right(tSysInfo.AppPath, 1) <> "\" Then tSysInfo.AppPath = tSysInfo.AppPath + "\"

        'デフォルトログ出力先
        tSysInfo.DefaultLogDir = stGetIni("SYSTEMINFO", "DefaultLogDir", tSysInfo.AppPath & "SecureStorage.ini", "C:\SecureLog\")
        ' Like AppPath, the log directory is normalised to a trailing backslash and created if
        ' missing, because subOutputLog and lRunExe append file names to it directly.
        If Right(tSysInfo.DefaultLogDir, 1) <> "\" Then tSysInfo.DefaultLogDir += "\"
        If System.IO.Directory.Exists(tSysInfo.DefaultLogDir) = False Then System.IO.Directory.CreateDirectory(tSysInfo.DefaultLogDir)
        'Scramode
        tSysInfo.ScrMode = CShort(stGetIni("SYSTEMINFO", "ScrMode", tSysInfo.AppPath & "SecureStorage.ini", "0"))
        'DefaultHistMode
        tSysInfo.DefaultHistMode = CShort(stGetIni("SYSTEMINFO", "DefaultHistMode", tSysInfo.AppPath & "SecureStorage.ini", "0"))
        'MaxRetryCnt
        tSysInfo.MaxRetryCnt = CShort(stGetIni("SYSTEMINFO", "MaxRetryCnt", tSysInfo.AppPath & "SecureStorage.ini", "3"))
        'DefaultStorage
        tSysInfo.DefaultStorage = CShort(stGetIni("SYSTEMINFO", "DefaultStorage", tSysInfo.AppPath & "SecureStorage.ini", "1"))
        'EventLogLevel
        tSysInfo.EventLogLevel = CShort(stGetIni("SYSTEMINFO", "EventLogLevel", tSysInfo.AppPath & "SecureStorage.ini", "0"))
        'SSFCFlg
        tSysInfo.SSFCFlg = CShort(stGetIni("SYSTEMINFO", "SSFCFlg", tSysInfo.AppPath & "SecureStorage.ini", "0"))
        'DataType
        tSysInfo.DataType = CShort(stGetIni("SYSTEMINFO", "DataType", tSysInfo.AppPath & "SecureStorage.ini", "0"))
        'LogPtnCnt
        tSysInfo.LogPtnCnt = CShort(stGetIni("SYSTEMINFO", "LogPtnCnt", tSysInfo.AppPath & "SecureStorage.ini", "1"))
        ' LogPtnCnt sets the array size; a count of 3 reads sections LOGPTN01 to LOGPTN03 into
        ' indexes 0 to 2. CShort throws if an INI value is not numeric.
        ReDim tSysInfo.LogPtn(tSysInfo.LogPtnCnt - 1)
        For ix As Short = 1 To tSysInfo.LogPtnCnt
            stWork = ""
            tSysInfo.LogPtn(ix - 1).STime = stGetIni("LOGPTN" & VB6.Format(ix, "00"), "STime", tSysInfo.AppPath & "SecureStorage.ini", "00:00")
            tSysInfo.LogPtn(ix - 1).ETime = stGetIni("LOGPTN" & VB6.Format(ix, "00"), "ETime", tSysInfo.AppPath & "SecureStorage.ini", "00:00")
            stWork = stGetIni("LOGPTN" & VB6.Format(ix, "00"), "Color", tSysInfo.AppPath & "SecureStorage.ini", "&H000000")
            ' Reverses the byte order of a "&HRRGGBB" string; "&H112233" becomes "&H332211". The
            ' value needs at least 8 characters, or Substring throws.
            tSysInfo.LogPtn(ix - 1).Color = "&H" & stWork.Substring(6, 2) & stWork.Substring(4, 2) & stWork.Substring(2, 2)
        Next
        tSysInfo.ConvertFlg = CShort(stGetIni("SYSTEMINFO", "ConvertFlg", tSysInfo.AppPath & "SecureStorage.ini", "0"))


        'システム固有情報の設定
        'SSFC
        tSSFCInfo.Initialize()
        'SystemCode
        stSystemCodeWork = ""
        stSystemCodeWork = stGetIni("SSFCINFO", "SYSTEMCODE", tSysInfo.AppPath & "SecureStorage.ini", "0011")
        ' Splits a four-hex-digit code into two "&H"-prefixed byte strings in written order;
        ' "ABCD" gives "&HAB" and "&HCD".
        tSSFCInfo.SystemCode(0) = "&H" & Left(stSystemCodeWork, 2)
        tSSFCInfo.SystemCode(1) = "&H" & Mid(stSystemCodeWork, 3, 2)
        'ServiceCode
        stServiceCodeWork = ""
        stServiceCodeWork = stGetIni("SSFCINFO", "SERVICECODE", tSysInfo.AppPath & "SecureStorage.ini", "FC0B")
        ' The service code is stored with its two bytes swapped; "ABCD" gives
        ' ServiceCode(0)="&HCD" and ServiceCode(1)="&HAB".
        tSSFCInfo.ServiceCode(0) = "&H" & Mid(stServiceCodeWork, 3, 2)
        tSSFCInfo.ServiceCode(1) = "&H" & Left(stServiceCodeWork, 2)
        tSSFCInfo.ReadBlock = CShort(stGetIni("SSFCINFO", "READ_BLOCK", tSysInfo.AppPath & "SecureStorage.ini", "4"))
        ' ReadBlock sizes both arrays. Keys run from ID1_* to IDn_*, and ID1 is stored at index 0.
        ReDim tSSFCInfo.ShiftByte(tSSFCInfo.ReadBlock - 1)
        ReDim tSSFCInfo.ReadByte(tSSFCInfo.ReadBlock - 1)
        For ix As Short = 1 To tSSFCInfo.ReadBlock
            tSSFCInfo.ShiftByte(ix - 1) = CShort(stGetIni("SSFCINFO", "ID" & ix & "_SHIFT", tSysInfo.AppPath & "SecureStorage.ini", "0"))
            tSSFCInfo.ReadByte(ix - 1) = CShort(stGetIni("SSFCINFO", "ID" & ix & "_READ", tSysInfo.AppPath & "SecureStorage.ini", "0"))
        Next

        'FC用ServiceCodeをセット(ReadFelicaのCallで使用する)
        ReDim serviceCode_For_ReadFelica(1)
        ' Comes from FelsLib.ini rather than SecureStorage.ini and gets the same byte swap as
        ' ServiceCode.
        stServiceCodeWork = stGetIni("ServiceCodeAndKey", "LOGエリア", tSysInfo.AppPath & "FelsLib.ini", "1309")
        serviceCode_For_ReadFelica(0) = "&H" & Mid(stServiceCodeWork, 3, 2)
        serviceCode_For_ReadFelica(1) = "&H" & Left(stServiceCodeWork, 2)

    End Sub

    '***************************************************************************************
    '* 重複起動チェック
    '* In: なし
    '* Out: なし
    '* Ret:    True - 既に起動済み
    '***************************************************************************************
    Function PrevInstance() As Boolean
        '自アプリケーションの起動状況を把握する
        'すでに自アプリケーションが起動されていたら
        '2以上の値になるはず
        If Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName).Length > 1 Then
            ' The count includes the current process, so one more copy with the same process name
            ' gives 2 and returns True.
            PrevInstance = True
        Else
            PrevInstance = False
        End If
    End Function

    '**************************************************************************************
    '*  与えられた文字列をSQL用に整形する
    '* In :
    '*     vChkstr - 対象文字列
    '*     iStr    - 1:文字列フラグ
    '* Out: なし
    '* Ret: 整形後文字列    :OK
    '**************************************************************************************
    Function stSqlStrChk(ByVal vChkstr As Object, ByVal iStr As Byte) As String
        ' Turns a value into a SQL literal. DBNull, or text that is blank after trimming, becomes
        ' the unquoted word NULL whatever iStr says.
        Dim strVal As String, iStrFlg As Byte
        '未設定の場合は"NULL"を返してスキップする
        If IsDBNull(vChkstr) Then stSqlStrChk = "NULL" : Exit Function
        If Len(Trim(vChkstr)) = 0 Then stSqlStrChk = "NULL" : Exit Function

        strVal = Trim(vChkstr) : iStrFlg = iStr
        Select Case iStrFlg
            '文字列用処理(定常)
            Case 1
                ' Single quotes are doubled inside the literal, so O'Neil becomes 'O''Neil'.
                strVal = Replace(strVal, "'", "''")
                stSqlStrChk = "'" & strVal & "'"
                '日付項目用処理(定常)
            Case 2
                stSqlStrChk = "'" & VB6.Format(strVal, "yyyy-mm-dd") & "'"
                '日付項目用処理(ACアクセス時 SQLStatementで使用時)
            Case 3
                ' Modes 3 and 4 use # delimiters for Access date literals, while mode 2 uses a
                ' quoted ISO-style date.
                stSqlStrChk = "#" & VB6.Format(strVal, "yyyy/mm/dd") & "#"
                '時間項目用処理(定常)
            Case 4
                stSqlStrChk = "#" & VB6.Format(strVal, "yyyy/mm/dd hh:nn:ss") & "#"
            Case 99
                strVal = Replace(strVal, "'", "''")
                ' Mode 99 builds a LIKE pattern that matches the value anywhere; "ab" becomes
                ' '%ab%'.
                stSqlStrChk = "'%" & strVal & "%'"
                '数値項目用処理
            Case Else
                ' Any other mode treats the value as numeric: " 12 " becomes 12 and is returned as
                ' "12". Text that is not numeric makes CDbl throw.
                stSqlStrChk = CDbl(strVal)
        End Select
    End Function

    '***************************************************************************************
    '* カンマ区切り文字列を文字列配列に変換
    '* In :
    '* Out: 
    '* Ret:    - 処理正常終了
    '***************************************************************************************
    Function GetArrayData(ByRef stLineData As String) As Object
        ' Splits one CSV line into fields and honours double quotes: a,"b,c",d gives a / b,c / d,
        ' and "a""b" gives a"b.
        Dim lowork As String
        Dim stext As String
        Dim stPrev As String
        Dim iQCnt As Short
        Dim ix As Short
        Dim sarr(0) As String

        lowork = stLineData
        stext = ""
        ix = 0
        iQCnt = 0
        While Len(lowork) <> 0
            stPrev = stext
            stext = Left(lowork, 1)
            ' An opening quote counts only at the start of an empty field. It sets iQCnt to 1, and
            ' stext is cleared so the next character does not see a quote as its predecessor.
            If Len(sarr(ix)) = 0 And stext = Chr(34) And iQCnt = 0 Then
                iQCnt = 1 : stext = ""
            ElseIf stext = Chr(34) Then
                iQCnt = iQCnt + 1
                ' A quote directly after another quote, making the count odd, is an escaped quote
                ' and adds one literal quote. Other quotes only move the count.
                If stPrev = Chr(34) And iQCnt Mod 2 = 1 Then
                    sarr(ix) = sarr(ix) & stext
                End If
            ElseIf stext = "," Then
                ' A comma splits fields only when the quotes seen so far are balanced (even
                ' count); inside an open quote it is kept as text.
                If (iQCnt Mod 2) = 0 Then
                    iQCnt = 0 : ix = ix + 1
                    ReDim Preserve sarr(ix)
                Else
                    sarr(ix) = sarr(ix) & stext
                End If
            Else
                sarr(ix) = sarr(ix) & stext
            End If
            lowork = Right(lowork, Len(lowork) - 1)
        End While

        ' Returns a copy of the array as Object, so callers get a String array with at least one
        ' element; an empty line gives one empty field.
        Return VB6.CopyArray(sarr)
    End Function

    'パス名にスペースがあった場合"で囲う(Process.Start用)
    Function stAddQuotesToFN(ByVal strFileName As String) As String
        ' InStr returns positions, and their bitwise Or is nonzero when either a space or a comma
        ' is present; either one causes the name to be quoted.
        If CBool(InStr(strFileName, " ") Or InStr(strFileName, ",")) Then
            'strFileNameの前後をはさむ""は半角ですので注意
            Return """" & strFileName & """"
        End If
        Return strFileName
    End Function

    ''' <summary>
    ''' Runs the door's executable with stCommandLine, retrying up to MaxRetryCnt times, and returns
    ''' its last exit code, or -1 if it could not start, the board check failed, or an error
    ''' occurred.
    ''' </summary>
    Public Function lRunExe(ByRef stCommandLine As String, ByRef iDoorNo As Short, Optional bBoardNoChk As Boolean = True) As Integer
        Dim iGetFileNo As Short
        Dim lReturn As Integer
        Dim lExitcode As Integer
        Dim stFileNa As String = ""
        Dim stExePath As String = ""
        Dim stParamFile As String
        Dim stLineWk As String
        Dim stBoardNo As String, stBoardNo_Secu As String, stCompCd As String
        Dim iSecuRo As Short, iCompCd As Short

        Dim bTransFlg As Boolean = False
        On Error GoTo lRunExe_Err

        Dim iRetry As Short          'リトライ回数
        Dim iSBoardNo As Short       '基板番号
        Dim brGetBoardNo As Boolean  'DOORS.Door="xxxx"固有項目「BoardNo」
        Dim brGetSecuRo As Boolean  'DOORS.Door="xxxx"固有項目「DoorType」
        Dim brGetCompCd As Boolean  'DOORS.Door="xxxx"固有項目「CompanyCode」

        Dim lproc As Integer
        Dim lret, lstart, lexec As Integer
        Dim lhProgram, lProgram As Integer
        Dim proc_sec As SECURITY_ATTRIBUTES
        Dim thread_sec As SECURITY_ATTRIBUTES
        Dim proc_inf As PROCESS_INFORMATION
        Dim start_inf As STARTUPINFO
        Dim sp As Short
        Dim ws As DAO.Workspace

        '変数設定
        lExitcode = -1
        stBoardNo = ""
        stBoardNo_Secu = ""
        iSecuRo = -1
        brGetBoardNo = False
        brGetSecuRo = False
        brGetCompCd = False

        ' Opened writable (ReadOnly False) only for this read; the update further down opens the
        ' database again inside a transaction.
        Dim db As DAO.Database = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")
        Dim rs As DAO.Recordset
        Dim strSQL As String
        strSQL = "SELECT DOORTYPE,BOARDNO,COMPANYCODE FROM DOORS WHERE DOORNO=" & stSqlStrChk(iDoorNo, 0)

        rs = db.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)
        ' DOORTYPE 0 picks Secu1 and 1 picks Secu2. A null DOORTYPE sets brGetSecuRo, so the retry
        ' loop alternates folders and the folder that works is written back later.
        If Not IsDBNull(rs.Fields("DOORTYPE").Value) Then
            If rs.Fields("DOORTYPE").Value = 0 Then
                stExePath = tSysInfo.AppPath & "Secu1\"
                stFileNa = tSysInfo.AppPath & "Secu1\E_Locker.exe"
            ElseIf rs.Fields("DOORTYPE").Value = 1 Then
                stExePath = tSysInfo.AppPath & "Secu2\"
                stFileNa = tSysInfo.AppPath & "Secu2\E_Locker.exe"
            End If
        Else
            brGetSecuRo = True
        End If
        ' Each br flag marks a DOORS column that was null and should be filled from what the
        ' executable reports.
        If Not IsDBNull(rs.Fields("BOARDNO").Value) Then
            stBoardNo = rs.Fields("BOARDNO").Value
            brGetBoardNo = False
        Else
            stBoardNo = ""
            brGetBoardNo = True
        End If
        If Not IsDBNull(rs.Fields("COMPANYCODE").Value) Then
            stCompCd = rs.Fields("COMPANYCODE").Value
            brGetCompCd = False
        Else
            stCompCd = ""
            brGetCompCd = True
        End If

        rs.Close()
        rs = Nothing
        db.Close()
        db = Nothing

        'Structure initialization
        proc_sec.nLength = Len(proc_sec)
        thread_sec.nLength = Len(thread_sec)
        start_inf.cb = Len(start_inf)
        start_inf.wShowWindow = SW_HIDE

        ' If MaxRetryCnt is below 1 the loop never runs, and lexec keeps its initial 0.
        For iRetry = 1 To tSysInfo.MaxRetryCnt
            If brGetSecuRo = True Then
                ' With an unknown door type, odd attempts try Secu1 (type 0) and even attempts try
                ' Secu2 (type 1). iSecuRo records which type is written back.
                If iRetry Mod 2 = 1 Then
                    stExePath = tSysInfo.AppPath & "Secu1\"
                    stFileNa = tSysInfo.AppPath & "Secu1\E_Locker.exe"
                    iSecuRo = 0
                Else
                    stExePath = tSysInfo.AppPath & "Secu2\"
                    stFileNa = tSysInfo.AppPath & "Secu2\E_Locker.exe"
                    iSecuRo = 1
                End If
            End If

            '処理の大元となるモジュールをカレントディレクトリに設定する
            ChDir(stExePath)

            'Create process
            lret = CreateProcess(vbNullString, stFileNa & " " & stCommandLine, proc_sec, thread_sec, False, 0, vbNullString, vbNullString, start_inf, proc_inf)
            ' A failed launch ends at once with -1 and no more retries; only a nonzero exit code
            ' leads to another attempt.
            If lret = 0 Then
                subOutputLog((stFileNa & "の起動に失敗しました。"), 1)
                lExitcode = -1
                tSysInfo.exePath = stFileNa
                lRunExe = lExitcode
                Exit Function
            End If
            subOutputLog((stFileNa & "を起動しました。"), 0)

            'Wait until the process is terminate
            While True
                ' Waits up to 65535 ms at a time and then polls the exit code, so the loop
                ' continues until the process no longer reports STILL_ACTIVE.
                WaitForSingleObject(proc_inf.hProcess, &HFFFF)
                Call GetExitCodeProcess(proc_inf.hProcess, lstart)
                If lstart <> STILL_ACTIVE Then
                    lexec = lstart
                    Exit While
                End If
            End While

            'Close process
            CloseHandle(proc_inf.hThread)
            CloseHandle(proc_inf.hProcess)

            If lexec = 0 Then
                subOutputLog((stFileNa & "が正常終了しました。"), 0)
                If bBoardNoChk = True Then
                    '基板番号とDBの基板番号を比較し、一致しない場合は実行終了
                    stParamFile = tSysInfo.DefaultLogDir & "E_Locker_Param.txt"
                    iGetFileNo = FreeFile()
                    FileOpen(iGetFileNo, stParamFile, OpenMode.Input)
                    stLineWk = LineInput(iGetFileNo)
                    stParamFile = LineInput(iGetFileNo)
                    FileClose(iGetFileNo)
                    FileOpen(iGetFileNo, stParamFile, OpenMode.Input)
                    If FileSystem.EOF(iGetFileNo) = False Then
                        stLineWk = LineInput(iGetFileNo)
                        Dim arrBoardNo() As String
                        ' The first data line is comma-separated. Field 2, with "0x" removed,
                        ' becomes stBoardNo_Secu, the value written to COMPANYCODE. Fields 3 and 4
                        ' are parsed, and CShort throws if they are not numeric.
                        arrBoardNo = Split(stLineWk, ",")
                        stBoardNo_Secu = Replace(arrBoardNo(2), "0x", "")
                        iSBoardNo = CShort("&H" & Replace(arrBoardNo(3), "0x", ""))
                        'Byte型情報を2倍する
                        iCompCd = CShort(arrBoardNo(4)) * 2
                    End If
                    ' The second data line, trimmed, replaces stCompCd. This is the value compared
                    ' with the stored BOARDNO and written to BOARDNO.
                    stLineWk = LineInput(iGetFileNo)
                    stCompCd = Trim(stLineWk)
                    FileClose(iGetFileNo)

                    ' The comparison runs only when the DOORS row already had a BOARDNO. A
                    ' mismatch returns -1 and stops retrying.
                    If brGetBoardNo = False Then
                        If stCompCd <> stBoardNo Then
                            MsgBox("基板番号が一致しません。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                            lexec = -1
                            Exit For
                        End If
                    End If
                    ' Only the columns that were null are written, in one transaction. bTransFlg
                    ' tells the error handler to roll back if Execute fails.
                    If brGetSecuRo = True Or brGetBoardNo = True Or brGetCompCd = True Then
                        ws = DAODBEngine_definst.Workspaces(0)
                        db = ws.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")
                        ws.BeginTrans()
                        bTransFlg = True
                        ' Each branch is one combination of the three flags, so the UPDATE sets
                        ' exactly the columns that were null.
                        If brGetSecuRo = True And brGetBoardNo = True And brGetCompCd = True Then
                            strSQL = "UPDATE DOORS SET DOORTYPE=" & stSqlStrChk(iSecuRo, 0) _
                                            & ",BOARDNO=" & stSqlStrChk(stCompCd, 1) _
                                            & ",COMPANYCODE=" & stSqlStrChk(stBoardNo_Secu, 1) _
                                            & " WHERE DOORNO=" & stSqlStrChk(iDoorNo, 0)
                        ElseIf brGetSecuRo = True And brGetBoardNo = True Then
                            strSQL = "UPDATE DOORS SET DOORTYPE=" & stSqlStrChk(iSecuRo, 0) _
                                            & ",BOARDNO=" & stSqlStrChk(stCompCd, 1) _
                                            & " WHERE DOORNO=" & stSqlStrChk(iDoorNo, 0)
                        ElseIf brGetSecuRo = True And brGetCompCd = True Then
                            strSQL = "UPDATE DOORS SET DOORTYPE=" & stSqlStrChk(iSecuRo, 0) _
                                            & ",COMPANYCODE=" & stSqlStrChk(stBoardNo_Secu, 1) _
                                            & " WHERE DOORNO=" & stSqlStrChk(iDoorNo, 0)
                        ElseIf brGetBoardNo = True And brGetCompCd = True Then
                            strSQL = "UPDATE DOORS SET BOARDNO=" & stSqlStrChk(stCompCd, 1) _
                                            & ",COMPANYCODE=" & stSqlStrChk(stBoardNo_Secu, 1) _
                                            & " WHERE DOORNO=" & stSqlStrChk(iDoorNo, 0)
                        ElseIf brGetSecuRo = True Then
                            strSQL = "UPDATE DOORS SET DOORTYPE=" & stSqlStrChk(iSecuRo, 0) _
                                            & " WHERE DOORNO=" & stSqlStrChk(iDoorNo, 0)
                        ElseIf brGetBoardNo = True Then
                            strSQL = "UPDATE DOORS SET BOARDNO=" & stSqlStrChk(stCompCd, 1) _
                                            & " WHERE DOORNO=" & stSqlStrChk(iDoorNo, 0)
                        ElseIf brGetCompCd = True Then
                            strSQL = "UPDATE DOORS SET COMPANYCODE=" & stSqlStrChk(stBoardNo_Secu, 1) _
                                            & " WHERE DOORNO=" & stSqlStrChk(iDoorNo, 0)
                        End If
                        db.Execute(strSQL)
                        ws.CommitTrans()
                        bTransFlg = False
                        db.Close()
                        db = Nothing
                        ws.Close()
                        ws = Nothing
                    End If
                End If
                ' A zero exit code ends the retries whether or not the board check ran.
                Exit For
            Else
                subOutputLog((stFileNa & "でエラーが発生しました。" & vbCrLf & _
                        "                   " & vbTab & "ErrNo=" & lexec), 1)
            End If
        Next iRetry

        ' tSysInfo.exePath always receives the last executable tried, on success, failure and
        ' error paths alike.
        lExitcode = lexec
        tSysInfo.exePath = stFileNa
        lRunExe = lExitcode
        Exit Function

lRunExe_Err:
        ' lExitcode is still -1 here unless the normal exit was reached, so any runtime error
        ' returns -1. Resources are released in reverse order, and the transaction is rolled back
        ' before its workspace closes.
        tSysInfo.exePath = stFileNa
        MsgBox(stFileNa & "の実行時にエラーが発生しました。" & vbCrLf & "詳しくはログファイルを参照して下さい。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
        subOutputLog(("Exe実行エラー。" & vbCrLf & _
                    "                   " & vbTab & "ErrNo=" & Err.Number & ":" & Err.Description), 1)
        If IsNothing(rs) = False Then rs.Close() : rs = Nothing
        If IsNothing(db) = False Then db.Close() : db = Nothing
        If bTransFlg = True Then ws.Rollback()
        If IsNothing(ws) = False Then ws.Close() : ws = Nothing
        If iGetFileNo > 0 Then FileClose(iGetFileNo)
        lRunExe = lExitcode
    End Function
    '***************************************************************************************
    '* イベントログ出力ロジック(基本的に、すべての処理に組み込む(最初に呼んでおくこと))
    '* In : stMsg        - ログメッセージ
    '*    : iOutputLevel - 出力レベル
    '* Out: なし
    '* Ret: なし
    '***************************************************************************************
    Sub subOutputLog(ByRef stMsg As String, ByRef iOutputLevel As Short)
        ' Appends one timestamped line to SecureEvent.log in DefaultLogDir, opening and closing
        ' the file on each call.
        Dim iGetFileNo As Short

        ' Only messages whose level is at least EventLogLevel are written. Callers pass 0 for
        ' progress and 1 for errors, so EventLogLevel 1 keeps only error lines.
        If tSysInfo.EventLogLevel > iOutputLevel Then Exit Sub

        iGetFileNo = FreeFile()
        FileOpen(iGetFileNo, tSysInfo.DefaultLogDir & "SecureEvent.log", OpenMode.Append)
        PrintLine(iGetFileNo, VB6.Format(Today, "YYYY/MM/DD") & " " & VB6.Format(TimeOfDay, "HH:NN:SS") & vbTab & stMsg)
        FileClose(iGetFileNo)
    End Sub

    '***************************************************************************************
    '* 与えられた文字列チェック ブランク→ゼロ character型結果取得関数
    '* In : vValue - 対象値
    '*    : iflg   - 0:数字 0以外:文字
    '* Out: なし
    '* Ret: 数値・文字ゼロ設定
    '***************************************************************************************
    Function stChkNull(ByVal vValue As Object, ByVal iflg As Short) As String
        ' Returns "0" (iflg 0) or "" (other iflg) for DBNull or zero-length values, and otherwise
        ' the value converted to String.
        Dim iExist As Integer

        If Not IsDBNull(vValue) Then
            If Len(vValue) Then
                iExist = 0
            Else
                iExist = 1
            End If
        Else
            iExist = 1
        End If

        If iExist Then
            If iflg = 0 Then
                stChkNull = "0"
            Else
                stChkNull = ""
            End If
        Else
            stChkNull = vValue
        End If

    End Function

    '***************************************************************************************
    '* ASCIIをcharに
    '*
    '* In :
    '* Out:
    '* Ret:
    '***************************************************************************************
    Public Function stAscToChr(ByRef stValue As String)
        ' Reads stValue as pairs of hex digits and turns each pair into a character; "4142" gives
        ' "AB". An odd last digit is converted alone.
        Dim iCnt As Short
        Dim stChrWk As String
        stChrWk = ""
        For iCnt = 1 To Len(stValue) Step 2
            stChrWk = stChrWk & Chr(CInt("&H" & Mid(stValue, iCnt, 2)))
        Next
        stAscToChr = stChrWk

    End Function

    '***************************************************************************************
    '* charをASCIIに
    '*
    '* In :
    '* Out:
    '* Ret:
    '***************************************************************************************
    Public Function stChrToAsc(ByVal stValue As String)
        ' Hex does not pad, so a character code below &H10 gives a single digit; Chr(9) gives "9",
        ' and that output no longer splits into pairs for stAscToChr.
        Dim iCnt As Integer
        Dim stASCWk As String

        stASCWk = ""
        For iCnt = 1 To Len(stValue)
            stASCWk = stASCWk & Hex(Asc(Mid(stValue, iCnt, 1)))
        Next
        stChrToAsc = stASCWk

    End Function

    '***************************************************************************************
    '* コンボボックス設定関数
    '* In :
    '* Out:
    '* Ret:
    '***************************************************************************************
    Sub gsSetCombobox(ByRef objCombo As ComboBox, ByVal strSetData As Object)
        ' Selects the item whose ItemData equals the trimmed value as an integer. If several
        ' match, the last one wins; with no match the current selection is kept. A non-numeric
        ' value makes CInt throw.
        Dim iCnt As Short

        If Not IsDBNull(strSetData) Then

            If Len(Trim(strSetData)) > 0 Then
                For iCnt = 0 To objCombo.Items.Count - 1
                    '数字
                    If VB6.GetItemData(objCombo, iCnt) = CInt(Trim(strSetData)) Then
                        'コンボボックス表示対象項目チェック
                        objCombo.SelectedIndex = iCnt
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds notes after a full-width colon only when notes are present; "3" with "North" gives
    ''' "3：North".
    ''' </summary>
    Public Function getDoorNo(doorNo As String, notes As String) As String
        If notes = "" Then
            Return doorNo
        Else
            Return doorNo & "：" & notes
        End If
    End Function

    ''' <summary>
    ''' Counts bytes in Shift_JIS rather than UTF-16 characters, so "aあ" gives 3 (1 + 2) instead of
    ''' 2.
    ''' </summary>
    Public Function gfLenBB(ByVal strInput As String) As Integer
        Dim varEncode As String         '文字コードCSV(ｼﾌﾄｼﾞｪｲｽ)
        Dim varByte As Integer          'バイト数
        varEncode = "Shift_JIS"         'VB既定(Unicode)を使う場合は指定不要

        varByte = LenB(strInput, varEncode)
        Return varByte

    End Function
    Public Function LenB(ByVal varInp As String, ByVal varEncode As String) As Integer
        Return System.Text.Encoding.GetEncoding(varEncode).GetByteCount(varInp)
    End Function
    '***************************************************************************************
    '* 作業者コンボセット関数
    '* In :  cmd - 作業者コンボボックス（設定）
    '* Out: 
    '* Ret:
    '***************************************************************************************
    Sub subSetCmb_EmpNm(ByRef cmb As ComboBox)
        Dim iCnt As Integer
        Dim strSQL As String
        Dim rs As DAO.Recordset

        cmb.Items.Clear()
        ' Opened read-only (third argument True), since the list is only read.
        Dim db As DAO.Database = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=YOUR_DB_PASSWORD")
        strSQL = "SELECT EMPNM FROM USERS ORDER BY USERSID"
        rs = db.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)
        iCnt = 0

        ' A blank item with data -1 always comes first. Each name's data is its 0-based position
        ' in USERSID order, not a database key.
        cmb.Items.Add(New VB6.ListBoxItem("", "-1"))
        While Not rs.EOF
            cmb.Items.Add(New VB6.ListBoxItem(stChkNull(rs.Fields("EMPNM").Value, 1), CStr(iCnt)))
            iCnt = iCnt + 1
            rs.MoveNext()
        End While

        rs.Close()
        rs = Nothing
        db.Close()
        db = Nothing
    End Sub

    '***************************************************************************************
    '* ドア番号コンボセット関数
    '* In :  cmd - ドア番号コンボボックス(設定)
    '* Out: 
    '* Ret:
    '***************************************************************************************
    Sub subSetCmb_DoorNo(ByRef cmb As ComboBox)
        Dim iCnt As Integer
        Dim strSQL As String
        Dim rs As DAO.Recordset

        cmb.Items.Clear()
        Dim db As DAO.Database = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=YOUR_DB_PASSWORD")
        strSQL = "SELECT DOORNO, NOTES FROM DOORS ORDER BY DOORNO"
        rs = db.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)
        iCnt = 0

        cmb.Items.Add(New VB6.ListBoxItem("", "-1"))
        While Not rs.EOF
            ' The display text is the door number plus notes, and the item data is the bare door
            ' number, so gsSetCombobox can select by door number.
            cmb.Items.Add(New VB6.ListBoxItem(getDoorNo(stChkNull(rs.Fields("DOORNO").Value, 1), stChkNull(rs.Fields("NOTES").Value, 1)), stChkNull(rs.Fields("DOORNO").Value, 1)))
            rs.MoveNext()
        End While

        rs.Close()
        rs = Nothing
        db.Close()
        db = Nothing
    End Sub

    '***************************************************************************************
    '* 有効フラグコンボセット関数
    '* In :  cmd - 有効フラグコンボボックス(設定)
    '* Out: 
    '* Ret:
    '***************************************************************************************
    Sub subSetCmb_VldFlg(ByRef cmb As ComboBox)
        ' Always builds 11 items: blank (-1), 0 as valid, then codes 1 to 9 as invalid.
        ' stGetValidFlgCodeData names only 0 and 1.
        Dim iCnt As Integer

        cmb.Items.Clear()
        cmb.Items.Add(New VB6.ListBoxItem("", "-1"))
        cmb.Items.Add(New VB6.ListBoxItem("0:有効", "0"))
        For iCnt = 1 To 9
            cmb.Items.Add(New VB6.ListBoxItem(CStr(iCnt) & ":無効", CStr(iCnt)))
        Next iCnt
    End Sub

    '***************************************************************************************
    '* 有効フラグコンボセット関数
    '* In :  cmd - 有効フラグコンボボックス(設定)
    '* Out: 
    '* Ret:
    '***************************************************************************************
    Sub subSetCmb_CertFlg(ByRef cmb As ComboBox)
        ' Builds the same 11 items as subSetCmb_VldFlg. stGetCertFlgCodeData names only codes 0
        ' and 1.
        Dim iCnt As Integer

        cmb.Items.Clear()
        cmb.Items.Add(New VB6.ListBoxItem("", "-1"))
        cmb.Items.Add(New VB6.ListBoxItem("0:有効", "0"))
        For iCnt = 1 To 9
            cmb.Items.Add(New VB6.ListBoxItem(CStr(iCnt) & ":無効", CStr(iCnt)))
        Next iCnt
    End Sub

    '***************************************************************************************
    '* LastDllErrをMsgに変換(APIエラー用)
    '*
    '* In: lngLastDllError
    '* Out: 
    '* Ret:
    '***************************************************************************************
    Function LastDllErrToErrMsg(ByVal lngLastDllError As Integer) As String
        Dim strError As VB6.FixedLengthString
        Dim lRet As Integer

        strError = New VB6.FixedLengthString(1024)
        ' The system message text for the error code goes into a 1024-character buffer. The result
        ' is "code:text", cut at the first NUL.
        lRet = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM Or FORMAT_MESSAGE_IGNORE_INSERTS, vbNullString, lngLastDllError, PROCESS_DEFAULT_LANGUAGE, strError.Value, Len(strError.Value), 0)

        LastDllErrToErrMsg = CStr(lngLastDllError) & ":" & Left(strError.Value, InStr(strError.Value, Chr(0)) - 1)
    End Function

    '------------------------------------------------------------------------------------------------
    'Xmlファイルの値を返す
    '------------------------------------------------------------------------------------------------
    '   stSname   - セクション名
    '   stIname   - Xml項目名
    '   stXmlFile - Xmlファイル名
    '   stDefault - デフォルト値
    '------------------------------------------------------------------------------------------------
    Function stGetXml(ByRef stSname As String, ByRef stIname As String, ByRef stXmlFile As String, Optional ByRef stDefault As String = "") As String
        ' Loads the whole file on every call and throws if it cannot be read; a missing match
        ' returns stDefault.
        Dim xml As New XmlDocument
        Dim nodeList As XmlNodeList
        Dim node As XmlNode
        Dim strRetVal As String

        '関数の値は常にXml項目の値(or デフォルト値)で返す
        strRetVal = stDefault
        xml.Load(stXmlFile)
        nodeList = xml.GetElementsByTagName("value")
        For Each node In nodeList
            ' A value counts only when its parent and grandparent are elements; the grandparent's
            ' tag name must equal stSname.
            If node.ParentNode.NodeType = XmlNodeType.Element AndAlso node.ParentNode.ParentNode.NodeType = XmlNodeType.Element Then
                ' The parent's markup must hold name="key", as a <setting> of the settings
                ' layout does. The last matching value wins.
                If node.ParentNode.OuterXml.IndexOf("name=""" & stIname & """") >= 0 Then
                    If node.ParentNode.ParentNode.Name = stSname Then
                        strRetVal = node.InnerText
                    End If
                End If
            End If
        Next
        'Xmlファイルの値を取得
        stGetXml = strRetVal
    End Function

    Function iSetXml(ByRef stSname As String, ByRef stLname As String, ByRef stBuf As String, ByRef stXmlFile As String) As Short
        ' Writes stBuf into every <value> that stGetXml's rule would match and saves the file.
        ' Returns 1 even if nothing matched, and 0 if loading, editing or saving throws.
        Dim xml As New XmlDocument
        Dim nodeList As XmlNodeList
        Dim node As XmlNode
        Dim strRetVal As String

        On Error GoTo iSetXml_Err

        xml.Load(stXmlFile)
        nodeList = xml.GetElementsByTagName("value")
        For Each node In nodeList
            If node.ParentNode.NodeType = XmlNodeType.Element AndAlso node.ParentNode.ParentNode.NodeType = XmlNodeType.Element Then
                If node.ParentNode.OuterXml.IndexOf("name=""" & stLname & """") >= 0 Then
                    If node.ParentNode.ParentNode.Name = stSname Then
                        node.InnerText = stBuf
                    End If
                End If
            End If
        Next node
        ' The file is rewritten even when no node changed.
        xml.Save(stXmlFile)
        Return 1
iSetXml_Err:
        Return 0

    End Function

    ''' <summary>
    ''' Maps code "0" and "1" to their labels; any other code gives "".
    ''' </summary>
    Public Function stGetCertFlgCodeData(ByVal code As String) As String
        Dim retVal As String = ""
        If code = "0" Then
            retVal = "有効"
        ElseIf code = "1" Then
            retVal = "無効"
        End If
        Return retVal
    End Function
    Public Function stGetValidFlgCodeData(ByVal code As String) As String
        Dim retVal As String = ""
        If code = "0" Then
            retVal = "有効"
        ElseIf code = "1" Then
            retVal = "無効"
        End If
        Return retVal
    End Function
    ''' <summary>
    ''' Only door types 0 and 1 have names, matching the two folders that lRunExe chooses between.
    ''' </summary>
    Public Function stGetDoorTypeCodeData(ByVal code As String) As String
        Dim retVal As String = ""
        If code = "0" Then
            retVal = "Cylebex"
        ElseIf code = "1" Then
            retVal = "CylebexFM"
        End If
        Return retVal
    End Function
    Public Function stGetCardIDmUid(ByVal mode As Integer) As String
        '戻り値
        Dim retId As String = ""
        Dim wNfcId As String
        ' Returns the card ID as uppercase hex, or "" when the reader fails to start, the DataType
        ' is not handled, or polling finds no card.
        Dim fcNo As New Felica_Nfc_Read.felica_nfc_support()

        '■ PaSoRi制御APIを初期化
        If Not fcNo.init() Then
            MessageBox.Show("PaSoRi制御でエラーが発生しました。以下のことを確認してください。" + vbNewLine + _
                            "　・適切なPaSoRiが接続されていること" + vbNewLine + _
                            "　・ドライバが正常にインストールされていること")
        Else

            '■ ポーリング実施
            Dim pollSuc As Boolean = False
            ' The DataType setting chooses the polling call: 0, 1 and 4 use pollingF, and 2 and 3
            ' use pollingM. Any other value leaves pollSuc False.
            Select Case tSysInfo.DataType
                Case 0, 1, 4 'SONY出荷品:Felica_Lite or CylebexFM:Felicaチップ
                    pollSuc = fcNo.pollingF
                Case 2 'Felica互換
                    pollSuc = fcNo.pollingM
                Case 3 'Felica互換
                    pollSuc = fcNo.pollingM
            End Select
            If Not pollSuc Then
            Else
                '■ IDmを取得
                wNfcId = ""
                For cnt As Integer = 0 To fcNo.NfcId.Length - 1
                    ' Each ID byte becomes two hex digits, so bytes 01 and 2A give "012A".
                    wNfcId += fcNo.NfcId(cnt).ToString("X2")
                Next
                retId = wNfcId
            End If
            '■ PaSoRi制御APIを終了
            fcNo.term()
            fcNo = Nothing
        End If

        Return retId

    End Function
    Public Function arrayGetSSFCInfo(ByRef frm As frmMain) As String()
        ' Returns at least two elements. After a successful poll it returns 2 + ReadBlock: the ID
        ' hex, the pad hex, then one hex string per block.
        Dim fcNo As New Felica_Nfc_Read.felica_nfc_support()
        Dim wNfcId As String
        Dim wNfcPad As String
        Dim retVal(1) As String

        '■ PaSoRi制御APIを初期化
        If Not fcNo.init() Then
            MessageBox.Show("PaSoRi制御でエラーが発生しました。以下のことを確認してください。" + vbNewLine + _
                            "　・適切なPaSoRiが接続されていること" + vbNewLine + _
                            "　・ドライバが正常にインストールされていること")
        Else

            '■ ポーリング実施
            Dim pollSuc As Boolean = False
            Select Case tSysInfo.DataType
                Case 0, 1, 4 'SONY出荷品:Felica_Lite or CylebexFM:Felicaチップ
                    pollSuc = fcNo.pollingF
                Case 2 'Felica互換
                    pollSuc = fcNo.pollingM
                Case 3 'Felica互換
                    pollSuc = fcNo.pollingM
            End Select
            If Not pollSuc Then
            Else
                Dim dataBuf() As Byte = Nothing '3-1.
                ' With ReadBlock 4 this gives indexes 0 to 5: 0 and 1 hold the ID and pad, and 2
                ' to 5 hold blocks 0 to 3.
                ReDim retVal(1 + tSSFCInfo.ReadBlock) '結果格納ワークエリア(便宜的に2個多く確保しておく)
                '■ IDmを取得
                wNfcId = ""
                For cnt As Integer = 0 To fcNo.NfcId.Length - 1
                    wNfcId += fcNo.NfcId(cnt).ToString("X2")
                Next
                wNfcPad = ""
                For cnt As Integer = 0 To fcNo.NfcPad.Length - 1
                    wNfcPad += fcNo.NfcPad(cnt).ToString("X2")
                Next
                retVal(0) = wNfcId
                retVal(1) = wNfcPad
                'ブロックリスト指定.lenは読込ブロック数
                Dim blockList(0 To 1) As UInt16  'BlockList[1]（ブロック番号)
                For ix As Integer = 1 To tSSFCInfo.ReadBlock
                    ' Reads one block per call by block number (ix - 1). A failed read leaves that
                    ' slot Nothing and does not stop the loop.
                    blockList(0) = CUShort(ix - 1)
                    If fcNo.NfcF_Read(dataBuf, blockList, 1) = False Then
                    Else
                        '変換処理
                        retVal(ix + 1) = BitConverter.ToString(dataBuf).Replace("-", "")
                    End If
                Next
            End If
            arrayGetSSFCInfo = retVal
            '■ PaSoRi制御APIを終了
            fcNo.term()
            fcNo = Nothing
        End If
        arrayGetSSFCInfo = retVal
    End Function

    '**********************************************************************
    '* COMオブジェクトを解放する（COMでないオブジェクトは何もしない）
    '**********************************************************************
    Sub subReleaseComObject(ByVal obj As Object)
        ' Only COM wrappers are released; other objects are left as they are.
        If Runtime.InteropServices.Marshal.IsComObject(obj) Then Runtime.InteropServices.Marshal.ReleaseComObject(obj)
    End Sub

    '**********************************************************************
    '* 一覧のコンボボックス列（DataSourceがDataTable）の値と表示名を対応付ける
    '* （MonoのDataGridViewComboBoxCellはValueMember/DisplayMemberを使わず、
    '*   値をそのまま表示し、選ばれた表示名をセルの値の型のコンバーターで値にする）
    '**********************************************************************
    Sub subSetComboCellMember(ByVal dgv As DataGridView)
        ' Both handlers apply only to combo-box columns whose DataSource is a DataTable;
        ' colComboCell filters out the rest.
        AddHandler dgv.CellFormatting, AddressOf ComboCell_CellFormatting
        AddHandler dgv.CellValueChanged, AddressOf ComboCell_CellValueChanged
    End Sub

    '値を表示名にして表示する
    Private Sub ComboCell_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
        Dim col As DataGridViewComboBoxColumn = colComboCell(sender, e.ColumnIndex, e.RowIndex)
        If col Is Nothing OrElse e.Value Is Nothing Then Exit Sub
        ' Finds the row whose ValueMember text equals the cell value and shows its DisplayMember;
        ' with no match the value is shown as it is.
        Dim dr As DataRow = drComboItem(col, col.ValueMember, e.Value)
        If dr IsNot Nothing Then
            e.Value = dr(col.DisplayMember).ToString()
            e.FormattingApplied = True
        End If
    End Sub

    '選ばれた表示名は値に戻し、値はセルの値の型（Monoでは文字列）で持つ
    '（数値のままでは、次に選ばれた表示名を数値として読もうとして確定できない）
    Private Sub ComboCell_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim col As DataGridViewComboBoxColumn = colComboCell(sender, e.ColumnIndex, e.RowIndex)
        If col Is Nothing Then Exit Sub
        Dim cell As DataGridViewCell = DirectCast(sender, DataGridView)(e.ColumnIndex, e.RowIndex)
        If cell.Value Is Nothing Then Exit Sub
        ' The display name is tried first, then the value, so one handler covers both a newly
        ' picked name and a value that is already stored.
        Dim dr As DataRow = If(drComboItem(col, col.DisplayMember, cell.Value), drComboItem(col, col.ValueMember, cell.Value))
        If dr Is Nothing Then Exit Sub
        ' Assigning the value fires CellValueChanged again. On that call the lookup finds the same
        ' row, the values are equal, and the chain stops there. Example: picking "Open" for a row
        ' with value 1 stores "1", and the next call leaves it unchanged.
        Dim value As Object = Convert.ChangeType(dr(col.ValueMember), cell.ValueType)
        If Not value.Equals(cell.Value) Then cell.Value = value
    End Sub

    Private Function colComboCell(ByVal dgv As Object, ByVal iCol As Integer, ByVal iRow As Integer) As DataGridViewComboBoxColumn
        ' Header cells have a negative row or column index and are ignored.
        If iCol < 0 Or iRow < 0 Then Return Nothing
        Dim col As DataGridViewComboBoxColumn = TryCast(DirectCast(dgv, DataGridView).Columns(iCol), DataGridViewComboBoxColumn)
        If col Is Nothing OrElse Not TypeOf col.DataSource Is DataTable Then Return Nothing
        Return col
    End Function

    Private Function drComboItem(ByVal col As DataGridViewComboBoxColumn, ByVal stMember As String, ByVal value As Object) As DataRow
        For Each dr As DataRow In DirectCast(col.DataSource, DataTable).Rows
            ' Compares as text, so the number 1 matches "1", and the first matching row is
            ' returned.
            If dr(stMember).ToString() = value.ToString() Then Return dr
        Next
        Return Nothing
    End Function

End Module
