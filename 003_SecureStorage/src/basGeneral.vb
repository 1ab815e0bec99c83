' Starts the application, keeps its settings file and a password-protected Access database in
' step, and imports and lists door open/lock history. Main checks for a running instance, loads
' the shared tSysInfo settings, handles first-run conversion, rejects settings combinations it
' cannot run with, and then opens either the login form or the main form. The settings screen
' calls bUpdateIni, which writes one group of values and then reloads tSysInfo, so every later
' reader sees the new values. subGetOpenHistoryList imports a door's log file into OPENHISTWORK
' inside one transaction, and subGetOpenHistList reads rows back into the history grid, coloring
' each one by time of day.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Module basGeneral

    ''' <summary>
    ''' Entry point. The order matters: tSysInfo must be loaded before any check below reads
    ''' ConvertFlg, SSFCFlg, DataType or AppPath.
    ''' </summary>
    Public Sub Main()

        Dim iRtn As Short
        Dim sPath As String
        Dim sSection As String
        Dim sKey As String
        Dim sDefault As String
        Dim pi As Short

        ' A second copy shows a notice and returns before any settings are read or forms are
        ' opened.
        If PrevInstance() = True Then
            MsgBox("既に起動しています。", MsgBoxStyle.Information, My.Application.Info.Title)
            Exit Sub
        End If
        ' SYSTEMINFO取得
        Call subGetSystemInfo()

        ' A ConvertFlg of anything other than 1 means the first-run question has not been settled
        ' yet.
        If tSysInfo.ConvertFlg <> 1 Then

            If MsgBox("旧CYLEBEXはインストール済みですか？", MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Application.Info.Title) = MsgBoxResult.Yes Then
                frmConvert.ShowDialog()
                ' Mono gives its message boxes the dialog as owner. Disposing it now, while its fonts live,
                ' keeps their finalizers at the end from laying it out with finalized fonts.
                frmConvert.Dispose()
                ' The conversion rewrote the ini: read the settings again.
                Call subGetSystemInfo()
            Else
                ' Answering No stores ConvertFlg=1, so the question is not asked on the next
                ' start. tSysInfo is not reloaded here, but nothing before the form choice reads
                ' ConvertFlg again.
                sSection = "SYSTEMINFO"
                sKey = "ConvertFlg"
                sDefault = "1"
                iRtn = iSetIni(sSection, sKey, sDefault, tSysInfo.AppPath & "SecureStorage.ini")
            End If
        End If

        ' With SSFC on, the operation types 3, 4, 0 and 2 each stop startup with their own
        ' message. Only other DataType values can run with SSFC.
        If tSysInfo.SSFCFlg = 1 Then
            Select Case tSysInfo.DataType

                Case 3
                    MsgBox("Mifare ID運用でSSFC対応ではアプリケーションを起動できません。" & vbCrLf & "設定ファイルの内容を修正してください。", MsgBoxStyle.Critical, My.Application.Info.Title)
                    Exit Sub
                Case 4
                    MsgBox("TypeB ID運用でSSFC対応ではアプリケーションを起動できません。" & vbCrLf & "設定ファイルの内容を修正してください。", MsgBoxStyle.Critical, My.Application.Info.Title)
                    Exit Sub
                Case 0

                    MsgBox("IDm運用でSSFC対応ではアプリケーションを起動できません。" & vbCrLf & "設定ファイルの内容を修正してください。", MsgBoxStyle.Critical, My.Application.Info.Title)
                    Exit Sub
                Case 2

                    MsgBox("UID運用でSSFC対応ではアプリケーションを起動できません。" & vbCrLf & "設定ファイルの内容を修正してください。", MsgBoxStyle.Critical, My.Application.Info.Title)
                    Exit Sub
            End Select
        End If
        ' The shared authorization level is cleared before either form opens.
        iAuth = 0
        ' iniファイル読込でログインフォームか履歴一覧を表示する
        sSection = "SYSTEMINFO"
        sKey = "DoLogin"
        sPath = tSysInfo.AppPath & "SecureStorage.ini"
        sDefault = "0"

        ' A missing DoLogin key falls back to "0" and shows the login form. Any other value goes
        ' straight to the main form.
        If stGetIni(sSection, sKey, sPath, sDefault) = "0" Then
            Call System.Windows.Forms.Application.Run(New frmLogin)
        Else
            Call System.Windows.Forms.Application.Run(New frmMain)
        End If

    End Sub

    ''' <summary>
    ''' 初期設定修正処理
    ''' </summary>
    ''' <param name="pattern"></param>
    ''' <param name="frm"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function bUpdateIni(ByVal pattern As Short, ByVal frm As frmMain) As Boolean

        Dim bRtn As Boolean

        Dim iRtn As Short
        Dim sSection As String
        Dim sKey As String
        Dim sValue As String
        Dim sPath As String
        Dim l As Integer
        Dim sTmp As String
        Dim iValue As Integer

        bRtn = False
        ' ①ログイン画面の表示を変更した場合
        ' ②ログファイル初期ディレクトリ変更の有無をチェック
        ' ③運用タイプを変更した場合
        ' ④ＳＳＦＣを変更した場合
        ' ⑤ポート設定を変更した場合
        ' ⑥文字色を変更した場合
        Select Case pattern
            Case 0

                If frm.rbtnDoLogin0_Set.Checked Then
                    iValue = 0
                ElseIf frm.rbtnDoLogin1_Set.Checked Then
                    iValue = 1
                End If

                sSection = "SYSTEMINFO"
                sKey = "DoLogin"
                sValue = CStr(iValue)
                sPath = tSysInfo.AppPath & "SecureStorage.ini"
                iRtn = iSetIni(sSection, sKey, sValue, sPath)
                iValue = CInt(sValue)

                ' Under Option Strict Off, FALSE compares as 0, so a zero result from the write
                ' counts as failure.
                If iRtn = FALSE Then
                    Exit Function
                End If
                Call subOutputLog("ログイン画面表示の設定を変更しました。", 0)

            Case 1
                sSection = "SYSTEMINFO"
                sKey = "DefaultLogDir"
                sValue = frm.txtDefaultLogDir_Set.Text
                sPath = tSysInfo.AppPath & "SecureStorage.ini"
                iRtn = iSetIni(sSection, sKey, sValue, sPath)
                frm.txtDefaultLogDir_Set.Text = sValue

                If iRtn = FALSE Then
                    Exit Function
                End If
                Call subOutputLog("ログファイル初期ディレクトリの設定を変更しました。", 0)

            Case 2
                ' The combo index is saved directly as the DataType number, so the list order must
                ' match the numbers tested elsewhere (0 and 2 in the ID branches).
                iValue = frm.cmbDataType_Set.SelectedIndex

                sSection = "SYSTEMINFO"
                sKey = "DataType"
                With frm.cmbDataType_Set
                    sValue = CStr(.SelectedIndex)
                    sPath = tSysInfo.AppPath & "SecureStorage.ini"
                    iRtn = iSetIni(sSection, sKey, sValue, sPath)
                    .SelectedIndex = CInt(sValue)
                End With

                If iRtn = FALSE Then
                    Exit Function
                End If
                Call subOutputLog("運用タイプの設定を変更しました。", 0)

            Case 3

                If frm.rbtnSsfcFlg0_Set.Checked Then
                    iValue = 0
                ElseIf frm.rbtnSsfcFlg1_Set.Checked Then
                    iValue = 1
                End If

                sSection = "SYSTEMINFO"
                sKey = "SSFCFlg"
                sValue = CStr(iValue)
                sPath = tSysInfo.AppPath & "SecureStorage.ini"
                iRtn = iSetIni(sSection, sKey, sValue, sPath)
                iValue = CInt(sValue)

                If iRtn = FALSE Then
                    Exit Function
                End If

                Call subOutputLog("SSFCの設定を変更しました。", 0)

            Case 4

                ' ＵＳＢポートの設定
                sSection = "E_Locker.My.MySettings"
                ' The USB port name goes into the XML settings file under Secu2. The infrared port
                ' goes into the ini file under Secu1. A failure on the first write skips the
                ' second.
                sKey = "SerialPortName"
                With frm.cmbUsbPort
                    sValue = .Text
                    sPath = tSysInfo.AppPath & "Secu2\E_Locker.exe.config"
                    iRtn = iSetXml(sSection, sKey, sValue, sPath)
                    .Text = sValue
                End With
                If iRtn = FALSE Then
                    Exit Function
                End If
                ' 赤外線ポート（iniに設定するのは１番以降）
                If frm.cmbInfraredPort.SelectedIndex > 0 Then
                    If VB6.GetItemData(frm.cmbInfraredPort, frm.cmbInfraredPort.SelectedIndex) <> -1 Then
                        iValue = VB6.GetItemData(frm.cmbInfraredPort, frm.cmbInfraredPort.SelectedIndex)
                    Else
                        iValue = -1
                    End If
                Else
                    iValue = -1
                End If
                sSection = "COMM"
                sKey = "PORT"
                sValue = CStr(iValue)
                sPath = tSysInfo.AppPath & "Secu1\E_Locker.ini"
                iRtn = iSetIni(sSection, sKey, sValue, sPath)
                iValue = CInt(sValue)
                If iRtn = FALSE Then
                    Exit Function
                End If

                Call subOutputLog("ポートの設定を変更しました。", 0)

            Case 5
                sTmp = ""

                With frm
                    ' Grid rows 0 and 1 map to sections LOGPTN01 and LOGPTN02. Each row writes
                    ' STime, then ETime, then Color, and stops at the first failed write.
                    For l = 0 To 1
                        ' 開始時刻
                        sTmp = VB6.Format(.dgvColor_Set(0, l).Value, "hh:mm")
                        ' ファイル書き込み処理
                        sSection = "LOGPTN" & VB6.Format(l + 1, "00")
                        sKey = "STime"
                        sPath = tSysInfo.AppPath & "SecureStorage.ini"
                        iRtn = iSetIni(sSection, sKey, sTmp, sPath)
                        If iRtn = FALSE Then
                            Exit Function
                        End If
                        ' 終了時刻
                        sTmp = VB6.Format(.dgvColor_Set(1, l).Value, "hh:mm")
                        ' ファイル書き込み処理
                        sSection = "LOGPTN" & VB6.Format(l + 1, "00")
                        sKey = "ETime"
                        sPath = tSysInfo.AppPath & "SecureStorage.ini"
                        iRtn = iSetIni(sSection, sKey, sTmp, sPath)
                        If iRtn = FALSE Then
                            Exit Function
                        End If
                        ' 色
                        sSection = "LOGPTN" & VB6.Format(l + 1, "00")
                        sKey = "Color"
                        With .dgvColor_Set(4, l)
                            sValue = CStr(.Value)
                            sPath = tSysInfo.AppPath & "SecureStorage.ini"
                            iRtn = iSetIni(sSection, sKey, sValue, sPath)
                            .Value = sValue
                            If iRtn = FALSE Then
                                Exit Function
                            End If
                        End With

                    Next l
                End With

                Call subOutputLog("履歴一覧の文字色を変更しました。", 0)
        End Select
        ' SystemInfo取得
        Call subGetSystemInfo()

        With frm
            ' ノート一覧の表示
            Select Case pattern
                Case 2, 3
                    ' グリッド設定
                    Dim sSetCol As Short
                    ' Only rows that already have column 1 or column 5 locked are changed.
                    ' DataType 0 or 2 makes column 5 the editable column. Any other type makes
                    ' column 1 editable, unless SSFC is on, in which case both columns are locked.
                    For r As Integer = 0 To .dgv_UI.RowCount - 1
                        If .dgv_UI(1, r).ReadOnly Or .dgv_UI(5, r).ReadOnly Then
                            Select Case tSysInfo.DataType
                                Case 0, 2
                                    .dgv_UI(1, r).ReadOnly = True
                                    .dgv_UI(5, r).ReadOnly = False
                                Case Else
                                    .dgv_UI(1, r).ReadOnly = False
                                    .dgv_UI(5, r).ReadOnly = True
                                    If tSysInfo.SSFCFlg = 1 Then
                                        .dgv_UI(1, r).ReadOnly = True
                                    End If
                            End Select
                        End If
                    Next

                Case 5
                    ' The times and color are read back from the file just written and from the
                    ' reloaded tSysInfo, so the grid shows what was actually stored.
                    For l = 1 To 2
                        sTmp = ""

                        ' 開始時刻
                        .dgvColor_Set(0, l - 1).Value = stGetIni("LOGPTN" & VB6.Format(l, "00"), "STime", tSysInfo.AppPath & "SecureStorage.ini", "00:00")
                        ' 終了時刻
                        .dgvColor_Set(1, l - 1).Value = stGetIni("LOGPTN" & VB6.Format(l, "00"), "ETime", tSysInfo.AppPath & "SecureStorage.ini", "00:00")
                        ' 色
                        .dgvColor_Set(2, l - 1).Style.BackColor = System.Drawing.ColorTranslator.FromHtml(tSysInfo.LogPtn(l - 1).Color)
                        sTmp = tSysInfo.LogPtn(l - 1).Color
                        ' Reverses the order of the three character pairs starting at positions 2,
                        ' 4 and 6 and adds the "&H" prefix. For example, "xxAABBCC" becomes
                        ' "&HCCBBAA". The stored color needs at least 8 characters for these
                        ' Substring calls.
                        .dgvColor_Set(4, l - 1).Value = "&H" & sTmp.Substring(6, 2) & sTmp.Substring(4, 2) & sTmp.Substring(2, 2)
                    Next l
            End Select
        End With

        bRtn = True

        Return bRtn

    End Function
    ''' <summary>
    ''' USERS.IDMをもとにUSERS.USERSIDを取得する
    ''' </summary>
    ''' <param name="vIDm"></param>
    ''' <param name="vID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function stGetUsersID(ByRef vIDm As Object, ByRef vID As Object) As String
        ' 初期処理
        Dim oDB As DAO.Database
        Dim oRS As DAO.Recordset = Nothing
        Dim sSQL As String
        Dim sID As String

        On Error GoTo L0

        stGetUsersID = ""

        ' Opens the database shared and writable, as DAO's OpenDatabase takes exclusive and
        ' read-only flags in that order.
        oDB = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")
        sID = ""

        Select Case tSysInfo.DataType

            Case 0, 2
                sSQL = "SELECT USERSID FROM USERS WHERE IDM=" & stSqlStrChk(vIDm, 1)
            Case Else
                ' ＳＳＦＣ無し設定
                If tSysInfo.SSFCFlg = 0 Then
                    sSQL = "SELECT USERSID FROM USERS WHERE EMPCD=" & stSqlStrChk(vID, 1)
                Else
                    sSQL = "SELECT USERSID FROM USERS WHERE IDM=" & stSqlStrChk(vIDm, 1) _
                         & " AND EMPCD=" & stSqlStrChk(vID, 1)
                End If
        End Select
        oRS = oDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)

        If oRS.EOF = False Then
            sID = oRS.Fields("USERSID").Value
        End If

        oRS.Close()
        oRS = Nothing

        oDB.Close()
        oDB = Nothing

        stGetUsersID = sID

        Exit Function

L0:
        MsgBox("USERSIDの取得に失敗しました。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.Title)

        If IsNothing(oRS) = False Then
            oRS.Close()
            oRS = Nothing
        End If

        If IsNothing(oDB) = False Then
            oDB.Close()
            oDB = Nothing
        End If

        Exit Function
    End Function

#Region "ファイル取込関連"
    ''' <summary>
    ''' 登録ファイルを取込（E_Locker.txt）
    ''' </summary>
    ''' <param name="iDoorNo"></param>
    ''' <remarks></remarks>
    Public Sub subGetOpenHistoryList(ByRef iDoorNo As Short, Optional ByRef sDoorType As Short = 0)

        Dim pi As Short
        Dim intLen As Short
        Dim intCardType As Short

        Dim sFilename As String
        Dim sFile As Short
        Dim sString As String

        Dim oDBWrk As DAO.Workspace = Nothing
        Dim oDB As DAO.Database = Nothing
        Dim oRS As DAO.Recordset = Nothing

        Dim sSQL As String

        Dim sDate As String
        Dim sTime As String
        Dim sStatus As String
        Dim sIDm As String
        Dim sEMPNM As String
        Dim sEncryptId As String

        Dim asParam() As String
        Dim sCardType As String

        Dim bTransFlg As Boolean = False
        On Error GoTo L2

        ' 取込ファイル名
        sFilename = tSysInfo.DefaultLogDir & "E_Locker_Param.txt"
        sFile = FreeFile()

        ' The parameter file is read in two lines: a header line that is discarded and the path of
        ' the log to import.
        FileOpen(sFile, sFilename, OpenMode.Input)
        ' ヘッダー情報を取る
        sString = LineInput(sFile)
        ' パラメータ情報を取る
        sFilename = LineInput(sFile)
        FileClose(sFile)

        ' sFilename now holds the log path read from the parameter file, so the Kill call below
        ' deletes the log file itself, not E_Locker_Param.txt, once its records are committed.
        FileOpen(sFile, sFilename, OpenMode.Input)

        Dim asParams() As String
        ' For an empty log, intCardType and intLen stay 0, and the record loop below never runs.
        If Not EOF(sFile) Then
            ' 登録ファイルヘッダ情報
            sString = LineInput(sFile)
            asParams = Split(sString, ",")
            ' Header field 3 holds the card type. Any "0x" prefix is removed and the rest is
            ' read as hex, so "0x02" becomes 2. This file value, not tSysInfo.DataType,
            ' picks the matching rule below.
            intCardType = CShort("&H" & Replace(asParams(3), "0x", ""))
            ' Header field 4 is doubled to give the number of ID characters kept from each record.
            ' For example, 8 gives 16, and Left trims each ID to that length.
            intLen = CShort(asParams(4)) * 2
        End If

        Dim CsvHeadCnt As Integer = 2
        ' Counting from 2 to ReadCsvHead skips further header lines, with the line just read
        ' counted as the first. The default of "1" skips nothing, while 3 skips two more lines.
        For pi = CsvHeadCnt To CInt(stGetIni("SYSTEMINFO", "ReadCsvHead", tSysInfo.AppPath & "SecureStorage.ini", "1"))

            If Not EOF(sFile) Then
                ' 登録ファイルヘッダ情報
                sString = LineInput(sFile)
            End If
        Next

        oDBWrk = DAODBEngine_definst.Workspaces(0)
        oDB = oDBWrk.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")
        oDBWrk.BeginTrans()
        bTransFlg = True
        ' オープン履歴作業テーブルの更新（始）
        sSQL = "UPDATE OPENHISTWORK SET LATESTFLG = 0 WHERE DOORNO=" & stSqlStrChk(iDoorNo, 0)
        oDB.Execute(sSQL, DAO.RecordsetOptionEnum.dbFailOnError)

        Do While EOF(sFile) = FALSE

            asParam = Nothing

            sIDm = ""
            sEMPNM = ""

            ' 1行読込
            sString = LineInput(sFile)

            asParam = Split(sString, ",")

            ' Fields 0 to 2 form the date, so a record whose field 1 is "00" is skipped without
            ' being stored.
            If asParam(1) = "00" Then
                Continue Do
            End If

            sDate = Trim(asParam(0)) & "/" & Trim(asParam(1)) & "/" & Trim(asParam(2))
            sTime = Trim(asParam(3)) & ":" & Trim(asParam(4)) & ":" & Trim(asParam(5))
            sCardType = Trim(Replace(asParam(7), "0x", "")) '01:開錠,02:施錠 03:開/施錠

            If sCardType = "01" Then
                sStatus = "開錠"
            ElseIf sCardType = "02" Then
                sStatus = "施錠"
            ElseIf sCardType = "03" Then
                sStatus = "開錠/施錠"
            Else
                sStatus = ""
            End If

            Select Case intCardType

                Case 0, 2
                    ' Types 0 and 2 keep the hex ID as it is and match it against USERS.IDM. A
                    ' miss leaves the name empty but still stores the event.
                    sIDm = Left(Trim(Replace(asParam(9), "0x", "")), intLen)

                    sSQL = "SELECT EMPNM FROM USERS WHERE IDM='" & Replace(sIDm, "'", "''") & "'"
                    oRS = oDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)

                    If oRS.EOF = FALSE Then
                        sEMPNM = stChkNull(oRS.Fields("EMPNM").Value, 1)
                    End If

                    oRS.Close()
                    oRS = Nothing

                Case Else
                    ' ＳＳＦＣ無し設定
                    If tSysInfo.SSFCFlg = 0 Then
                        sIDm = Left(Trim(Replace(asParam(9), "0x", "")), intLen)

                        ' The converted ID has embedded null characters removed before it is
                        ' matched against EMPCD.
                        sIDm = Replace(stAscToChr(sIDm), vbNullChar, "")

                        sSQL = "SELECT EMPNM FROM USERS WHERE EMPCD='" & Replace(sIDm, "'", "''") & "'"
                        oRS = oDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)

                        If oRS.EOF = FALSE Then
                            sEMPNM = stChkNull(oRS.Fields("EMPNM").Value, 1)
                        End If
                        oRS.Close()
                        oRS = Nothing
                    Else
                        ' ＳＳＦＣ有り設定
                        If sDoorType = 0 Then
                            ' With SSFC on and door type 0, the ID is matched against ENCRYPTID. A
                            ' hit stores the user's EMPCD as the ID, and a miss keeps the raw hex
                            ' ID.
                            sEncryptId = Left(Trim(Replace(asParam(9), "0x", "")), intLen)
                            sSQL = "SELECT EMPCD,EMPNM FROM USERS WHERE ENCRYPTID='" & Replace(sEncryptId, "'", "''") & "'"
                            oRS = oDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)
                            If oRS.EOF = False Then
                                sIDm = stChkNull(oRS.Fields("EMPCD").Value, 1)
                                sEMPNM = stChkNull(oRS.Fields("EMPNM").Value, 1)
                            Else
                                sIDm = Left(Trim(Replace(asParam(9), "0x", "")), intLen)
                                sEMPNM = ""
                            End If
                            ' クローズ
                            oRS.Close()
                            oRS = Nothing
                        Else
                            sIDm = Left(Trim(Replace(asParam(9), "0x", "")), intLen)
                            ' hex文字はすべて小文字に変換
                            sIDm = StrConv(sIDm, VbStrConv.Lowercase)
                            ' ffは削除する
                            sIDm = Replace(sIDm, "ff", "")
                            ' 16から10へ
                            sIDm = Replace(stAscToChr(sIDm), vbNullChar, "")

                            sSQL = "SELECT EMPNM FROM USERS WHERE EMPCD='" & Replace(sIDm, "'", "''") & "'"
                            oRS = oDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)
                            If oRS.EOF = False Then
                                sEMPNM = stChkNull(oRS.Fields("EMPNM").Value, 1)
                            End If
                            ' クローズ
                            oRS.Close()
                            oRS = Nothing
                        End If
                    End If
            End Select
            ' 同一の履歴あり？
            sSQL = "SELECT * FROM OPENHISTWORK" _
                 & " WHERE HISTTIME=" & stSqlStrChk(sDate & " " & sTime, 4) _
                & " AND STATUS=" & stSqlStrChk(sStatus, 1) _
                 & " AND IDM=" & stSqlStrChk(sIDm, 1) _
                & " AND DOORNO=" & stSqlStrChk(iDoorNo, 0)
            oRS = oDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

            If oRS.EOF = TRUE Then    ' 履歴登録

                ' HISTGETTIME records the import time through Access's NOW, and CARDCATEGORY comes
                ' from field 6 with any "0x" removed.
                sSQL = "INSERT INTO OPENHISTWORK(HISTTIME,STATUS,IDM,DOORNO,EMPNM,HISTGETTIME,CARDCATEGORY,LATESTFLG) VALUES(" _
                     & stSqlStrChk(sDate & " " & sTime, 4) & "," _
                     & stSqlStrChk(sStatus, 1) & "," _
                     & stSqlStrChk(sIDm, 1) & "," _
                     & stSqlStrChk(iDoorNo, 1) & "," _
                     & stSqlStrChk(sEMPNM, 1) & "," _
                     & "NOW," _
                     & stSqlStrChk(Trim(Replace(asParam(6), "0x", "")), 1) & "," _
                     & "1" & ")"

                oDB.Execute(sSQL, DAO.RecordsetOptionEnum.dbFailOnError)
            Else
                ' 履歴フラグ更新
                sSQL = "UPDATE OPENHISTWORK SET LATESTFLG=1 WHERE HISTTIME=" & stSqlStrChk(sDate & " " & sTime, 4) _
                    & " AND STATUS=" & stSqlStrChk(sStatus, 1) _
                 & " AND IDM=" & stSqlStrChk(sIDm, 1) _
                & " AND DOORNO=" & stSqlStrChk(iDoorNo, 0)

                oDB.Execute(sSQL, DAO.RecordsetOptionEnum.dbFailOnError)
            End If
            oRS.Close()
            oRS = Nothing
        Loop

        ' 氏名変更対応（履歴一覧で氏名修正）
        Select Case intCardType

            Case 0, 2
                sSQL = "UPDATE OPENHISTWORK INNER JOIN USERS ON OPENHISTWORK.IDM=USERS.IDM SET OPENHISTWORK.EMPNM=USERS.EMPNM WHERE OPENHISTWORK.DOORNO=" & stSqlStrChk(iDoorNo, 0)
            Case Else
                If tSysInfo.SSFCFlg = 0 Then
                    sSQL = "UPDATE OPENHISTWORK INNER JOIN USERS ON OPENHISTWORK.IDM=USERS.EMPCD SET OPENHISTWORK.EMPNM=USERS.EMPNM WHERE OPENHISTWORK.DOORNO=" & stSqlStrChk(iDoorNo, 0)
                Else
                    If sDoorType = 0 Then
                        sSQL = "UPDATE OPENHISTWORK INNER JOIN USERS ON OPENHISTWORK.IDM=USERS.ENCRYPTID SET OPENHISTWORK.EMPNM=USERS.EMPNM WHERE OPENHISTWORK.DOORNO=" & stSqlStrChk(iDoorNo, 0)
                    Else
                        sSQL = "UPDATE OPENHISTWORK INNER JOIN USERS ON OPENHISTWORK.IDM=USERS.EMPCD SET OPENHISTWORK.EMPNM=USERS.EMPNM WHERE OPENHISTWORK.DOORNO=" & stSqlStrChk(iDoorNo, 0)
                    End If
                End If
        End Select

        oDB.Execute(sSQL, DAO.RecordsetOptionEnum.dbFailOnError)
        ' The commit comes before the file is closed and deleted. A failure before this point goes
        ' to L2 and leaves the log in place.
        oDBWrk.CommitTrans(0)

        oDB.Close()
        oDB = Nothing
        oDBWrk.Close()
        oDBWrk = Nothing

        ' ファイルのクローズ
        FileClose(sFile)
        ' 元ファイル削除
        Kill(sFilename)

        Exit Sub

L2:
        MsgBox("履歴取得に失敗しました。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.Title)

        If IsNothing(oRS) = FALSE Then
            oRS.Close()
            oRS = Nothing
        End If

        If IsNothing(oDB) = FALSE Then
            oDB.Close()
            oDB = Nothing
        End If

        If IsNothing(oDBWrk) = FALSE Then
            ' Rollback is called only once BeginTrans has run, as tracked by bTransFlg.
            If bTransFlg = True Then oDBWrk.Rollback()
            oDBWrk.Close()
            oDBWrk = Nothing
        End If

        ' ファイルのクローズ
        ' The file is kept, since the transaction was rolled back and it still holds the records.
        FileClose(sFile)
        Exit Sub

    End Sub

#End Region

#Region "検索表示関連"
    ''' <summary>
    ''' 履歴一覧表示（検索用）
    ''' </summary>
    ''' <param name="frm"></param>
    ''' <param name="bFlg"></param>
    ''' <remarks></remarks>
    Public Sub subGetOpenHistList(ByRef frm As frmMain, ByVal bFlg As Boolean)

        Dim aDate() As String

        Dim oDB As DAO.Database
        Dim oRS As DAO.Recordset
        Dim sSQL As String

        Dim sKeepColor As String
        Dim sCompDate As String
        Dim sKeepDate As String
        Dim i As Integer
        Dim r As Integer

        Dim c As Integer

        On Error GoTo L0

        If bFlg = TRUE Then
            ' 汎用検索
            sSQL = stGetSearchCondition_HI(frm, True)
        Else
            ' 一覧表示
            sSQL = stGetSearchCondition_HI(frm, False)
        End If

        ' Opened read-only, since this path only reads.
        oDB = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=YOUR_DB_PASSWORD")
        oRS = oDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)

        With frm
            ' The grid is emptied first and then grown one row at a time. Each new row is the last
            ' index, RowCount - 1.
            .dgv_HI.RowCount = 0

            If oRS.EOF = False Then
                Do Until oRS.EOF

                    .dgv_HI.RowCount = .dgv_HI.RowCount + 1
                    .dgv_HI(0, .dgv_HI.RowCount - 1).Value = stChkNull(oRS.Fields("DOORNO").Value, 0)
                    .dgv_HI(1, .dgv_HI.RowCount - 1).Value = stChkNull(oRS.Fields("NOTES").Value, 1)

                    ' 開始日時を分割する
                    aDate = Nothing
                    ' HISTTIME is split at the space into a date part and a time part. The time
                    ' part is what gets tested against each window.
                    aDate = Split(oRS.Fields("HISTTIME").Value, " ")

                    ' 色変更用
                    sKeepColor = ""

                    If IsNothing(aDate) = FALSE Then    ' 分離成功

                        sKeepDate = aDate(0)
                        sCompDate = aDate(1)

                        ' Patterns are tried in order and the first match wins. If none matches,
                        ' sKeepColor stays empty for that row.
                        For i = 0 To tSysInfo.LogPtnCnt - 1 Step 1

                            r = i
                            ' Zero-padded hh:mm text sorts in time order, so a string comparison
                            ' here detects a window that does not cross midnight. Such a window
                            ' includes its start and excludes its end.
                            If tSysInfo.LogPtn(r).STime < tSysInfo.LogPtn(r).ETime Then
                                If CDate(tSysInfo.LogPtn(r).STime) <= CDate(sCompDate) And CDate(tSysInfo.LogPtn(r).ETime) > CDate(sCompDate) Then

                                    sKeepColor = tSysInfo.LogPtn(r).Color
                                    Exit For
                                End If
                            Else
                                ' 開始日時と終了日時に該当する
                                ' 適用日：前日 終了日時
                                ' 適用日：本日　開始日時
                                ' 適用日：本日　終了日時
                                If CDate(VB6.Format(sKeepDate & " " & tSysInfo.LogPtn(r).STime, "yyyy/mm/dd hh:nn:ss")) <= CDate(VB6.Format(sKeepDate & " " & sCompDate, "yyyy/mm/dd hh:nn:ss")) And _
                                   CDate(VB6.Format(CStr(DateAdd(DateInterval.Day, 1, CDate(sKeepDate))) & " " & tSysInfo.LogPtn(r).ETime, "yyyy/mm/dd hh:nn:ss")) > CDate(VB6.Format(sKeepDate & " " & sCompDate, "yyyy/mm/dd hh:nn:ss")) Or _
                                   CDate(VB6.Format(CStr(DateAdd(DateInterval.Day, -1, CDate(sKeepDate))) & " " & tSysInfo.LogPtn(r).STime, "yyyy/mm/dd hh:nn:ss")) <= CDate(VB6.Format(sKeepDate & " " & sCompDate, "yyyy/mm/dd hh:nn:ss")) And _
                                   CDate(VB6.Format(sKeepDate & " " & tSysInfo.LogPtn(r).ETime, "yyyy/mm/dd hh:nn:ss")) > CDate(VB6.Format(sKeepDate & " " & sCompDate, "yyyy/mm/dd hh:nn:ss")) Then

                                    sKeepColor = tSysInfo.LogPtn(r).Color
                                    Exit For
                                End If
                            End If
                        Next i
                    End If

                    .dgv_HI(2, .dgv_HI.RowCount - 1).Value = stChkNull(oRS.Fields("HISTTIME").Value, 1)
                    .dgv_HI(3, .dgv_HI.RowCount - 1).Value = stChkNull(oRS.Fields("IDM").Value, 1)
                    .dgv_HI(4, .dgv_HI.RowCount - 1).Value = stChkNull(oRS.Fields("EMPNM").Value, 1)
                    .dgv_HI(5, .dgv_HI.RowCount - 1).Value = stChkNull(oRS.Fields("STATUS").Value, 1)
                    .dgv_HI(6, .dgv_HI.RowCount - 1).Value = stChkNull(oRS.Fields("CARDCATEGORY").Value, 1)
                    .dgv_HI(7, .dgv_HI.RowCount - 1).Value = stChkNull(oRS.Fields("HISTGETTIME").Value, 1)

                    ' 色設定
                    For c = 0 To .dgv_HI.ColumnCount - 1
                        ' Only visible cells get the text color.
                        If .dgv_HI(c, .dgv_HI.RowCount - 1).Visible = True Then
                            .dgv_HI(c, .dgv_HI.RowCount - 1).Style.ForeColor = System.Drawing.ColorTranslator.FromHtml(sKeepColor)
                        End If
                    Next c

                    oRS.MoveNext()
                Loop
            Else
                ' The "no match" notice appears only for a search. An empty plain list just leaves
                ' the grid empty.
                If bFlg = TRUE Then

                    MsgBox("検索条件に合致する情報はありませんでした。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.Title)
                End If
            End If
        End With

        oRS.Close()
        oRS = Nothing

        oDB.Close()
        oDB = Nothing

        Exit Sub

L0:
        MsgBox("履歴の検索に失敗しました。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.Title)

        If IsNothing(oRS) = FALSE Then
            oRS.Close()
            oRS = Nothing
        End If

        If IsNothing(oDB) = FALSE Then
            oDB.Close()
            oDB = Nothing
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Like区の作成処理
    ''' </summary>
    ''' <param name="stColmun">カラム名</param>
    ''' <param name="stTxt"> 入力値</param>
    ''' <param name="oRbtn">  前方or後方一致Radio</param>
    ''' <param name="pattern">Type区分　文字 or 数値</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function stMakeLikeCondition(ByRef stColmun As String, ByRef stTxt As String, ByRef oRbtn As System.Windows.Forms.RadioButton, ByVal pattern As Integer) As String

        Dim bWhere As Boolean = True

        stMakeLikeCondition = ""
        If pattern = 0 Then
            ' 文字
            Select Case oRbtn.Checked
                Case False
                    stMakeLikeCondition = stColmun & " LIKE " & stSqlStrChk("*" & stTxt & "*", 1) & " AND "
                Case True
                    stMakeLikeCondition = stColmun & "=" & stSqlStrChk(stTxt, 1) & " AND "
            End Select
        Else
            ' 数値
            Select Case oRbtn.Checked
                Case False
                    stMakeLikeCondition = stColmun & " LIKE '*" & Replace(stTxt, "'", "''") & "*' AND "
                Case True
                    stMakeLikeCondition = stColmun & "=" & stSqlStrChk(stTxt, 0) & " AND "
            End Select
        End If
    End Function

End Module
