' Lets the user choose which users may unlock the door in the row `selectedIndex` of `frm.dgv_DI`,
' save that choice to the DOORUSER table, and exchange user lists with an external program started
' through `lRunExe`. `setFrm` and `setSelectedIndex` must be called before the form loads, because
' Load reads the door number and the linked USERSID list from that row. The grid's colours carry
' the state: an Aqua column 2 means unlock is allowed, a Pink column 3 means it is not, and column
' 5 holds the USERSID used when saving. Writing goes history check, then `bBatchExtraction`, then
' `bExecUserReg`, and reading goes `bExecUserGet`, then `subCompareIdm`. These steps pass data
' through the `stFile` temp CSV and the shared E_Locker_Param.txt file.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Public Class frmSetOpenAuth2
    Inherits System.Windows.Forms.Form

#Region "定数定義"
#End Region

#Region "プライベート変数定義"
    ''' <summary>
    ''' Row of `frm.dgv_DI` that this form edits; Load reads it and `btnUpd_Click` writes back to
    ''' the same row.
    ''' </summary>
    Dim selectedIndex As Integer
    Private frm As frmMain
    ''' <summary>
    ''' Set when a click actually flips a row's permission colour; FormClosing uses it to decide
    ''' whether to ask before discarding.
    ''' </summary>
    Private colorChange As Boolean
    ''' <summary>
    ''' Door number taken from column 1 of the selected row; used as the DOORUSER key and passed to
    ''' `lRunExe`.
    ''' </summary>
    Private doorNo As String
    ''' <summary>
    ''' Path of the temp CSV shared between the extraction, registration, read and compare steps;
    ''' each step expects the path set by the one before it.
    ''' </summary>
    Private stFile As String
#End Region

    ' ================================================================================
    '   機能      : フォーム表示時処理 (Load)
    '   返り血    : なし
    '   機能説明  : 
    '   備考      : 
    ' ================================================================================
    Private Sub frmSetOpenAuth_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim DB As DAO.Database
        Dim Rs As DAO.Recordset
        Dim strSql As String
        Dim linkUserId As String()
        Dim blnFindHit As Boolean
        Dim j As Integer

        ' Fills the grid with one row per USERS record, ordered by USERSID then IDM.
        dgv.Columns(0).HeaderText = strUSERID

        ' Column 1 of the caller's grid holds the door number; column 12 holds the linked USERSIDs
        ' joined with "/".
        doorNo = frm.dgv_DI.Item(1, selectedIndex).Value

        Dim strLinkUserId As String = frm.dgv_DI.Item(12, selectedIndex).Value

        linkUserId = Nothing
        ' A null link string leaves `linkUserId` as Nothing, so every row below gets the "no
        ' permission" colour.
        If Not strLinkUserId Is Nothing Then
            linkUserId = strLinkUserId.Split("/")
        End If

        strSql = "SELECT IDM,EMPCD,ENCRYPTID,EMPNM,USERSID FROM USERS ORDER BY USERSID,IDM"
        DB = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=<DB_PASSWORD>")
        Rs = DB.OpenRecordset(strSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)
        Do Until Rs.EOF
            dgv.RowCount = dgv.RowCount + 1

            ' Column 0 shows IDM when DataType is 0 or 2, otherwise EMPCD; column 6 gets ENCRYPTID
            ' only when SSFCFlg is non-zero and stays empty in every other case.
            Select Case tSysInfo.DataType
                Case 0, 2
                    ' Felica,MF
                    dgv.Item(0, dgv.RowCount - 1).Value = stChkNull(Rs.Fields("IDM").Value, 1)
                    dgv.Item(6, dgv.RowCount - 1).Value = ""
                Case Else
                    ' SSFC
                    If tSysInfo.SSFCFlg = 0 Then
                        dgv.Item(0, dgv.RowCount - 1).Value = stChkNull(Rs.Fields("EMPCD").Value, 1)
                        dgv.Item(6, dgv.RowCount - 1).Value = ""
                    Else
                        dgv.Item(0, dgv.RowCount - 1).Value = stChkNull(Rs.Fields("EMPCD").Value, 1)
                        dgv.Item(6, dgv.RowCount - 1).Value = stChkNull(Rs.Fields("ENCRYPTID").Value, 1)
                    End If
            End Select

            dgv.Item(1, dgv.RowCount - 1).Value = stChkNull(Rs.Fields("EMPNM").Value, 1)
            ' The text in columns 2 and 3 never changes; only the back colour set below marks
            ' which option is chosen.
            dgv.Item(2, dgv.RowCount - 1).Value = "あり"
            dgv.Item(3, dgv.RowCount - 1).Value = "なし"

            dgv.Item(5, dgv.RowCount - 1).Value = stChkNull(Rs.Fields("USERSID").Value, 1)

            ' Example: with links "12/34", a row whose USERSID is 34 matches the second entry and
            ' gets Aqua in column 2, while USERSID 56 matches nothing and gets Pink in column 3.
            If Not linkUserId Is Nothing Then
                ' リンク情報から判定
                blnFindHit = False
                For j = 0 To linkUserId.Length - 1
                    If linkUserId(j).ToString = stChkNull(dgv.Item(5, dgv.RowCount - 1).Value, 1) Then
                        blnFindHit = True
                        Exit For
                    End If
                Next
                If blnFindHit Then
                    dgv.Item(2, dgv.RowCount - 1).Style.BackColor = Color.Aqua
                Else
                    dgv.Item(3, dgv.RowCount - 1).Style.BackColor = Color.Pink
                End If
            Else
                ' なければ無条件で開錠権なし
                dgv.Item(3, dgv.RowCount - 1).Style.BackColor = Color.Pink
            End If

            Rs.MoveNext()
        Loop

        Rs.Close()
        Rs = Nothing
        DB.Close()
        DB = Nothing

        ' Reset after filling so the initial colouring does not count as a user change.
        colorChange = False

        ' ログ出力
        subOutputLog("扉情報：開錠権限設定画面表示。", 0)

    End Sub

    ' ================================================================================
    '   機能      : フォームクローズ時処理 (FormClosing)
    '   返り血    : なし
    '   機能説明  : 
    '   備考      : 
    ' ================================================================================
    Private Sub FrmSetOpenAuth2_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim CloseReason As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        Dim trace As New System.Diagnostics.StackTrace(True)
        ' Only a user-initiated close prompts or disposes; every other close reason returns
        ' without doing anything.
        Select Case CloseReason
            Case System.Windows.Forms.CloseReason.None 'チェックなし
                Exit Sub
            Case System.Windows.Forms.CloseReason.FormOwnerClosing '親フォームを閉じる
                Exit Sub
            Case System.Windows.Forms.CloseReason.WindowsShutDown 'Windows終了監視
                Exit Sub
            Case System.Windows.Forms.CloseReason.MdiFormClosing 'MDI用
                Exit Sub
            Case System.Windows.Forms.CloseReason.UserClosing 'キャンセル処理

                ' Choosing Cancel puts the flag back on the event args to keep the form open;
                ' choosing OK, or having no change, disposes the form.
                If colorChange Then
                    Select Case MsgBox("開錠権限が変更されていますが、キャンセルしてもよろしいですか？", vbOKCancel + vbQuestion, My.Application.Info.Title)
                        Case MsgBoxResult.Cancel
                            Cancel = True
                            eventArgs.Cancel = Cancel
                        Case MsgBoxResult.Ok
                            Me.Dispose()
                    End Select
                Else
                    Me.Dispose()
                End If

            Case System.Windows.Forms.CloseReason.TaskManagerClosing
                Exit Sub
            Case System.Windows.Forms.CloseReason.ApplicationExitCall 'アプリケーション終了処理
                Exit Sub
        End Select
    End Sub
    ' ================================================================================
    '   機能      : 閉じる処理
    '   返り血    : なし
    '   機能説明  : 
    '   備考      : 
    ' ================================================================================
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Must be called before the form loads.
    ''' </summary>
    Public Sub setSelectedIndex(ByVal val As Integer)
        selectedIndex = val
    End Sub

    ''' <summary>
    ''' Stores the caller's form; Load, `btnUpd_Click` read and write its `dgv_DI` grid.
    ''' </summary>
    Public Sub setFrm(ByRef frm As frmMain)
        Me.frm = frm
    End Sub

    ''' <summary>
    ''' Clicking column 2 or 3 selects that option for the row by colouring it and whitening the
    ''' other column. Header clicks (row -1) are ignored, and re-clicking the already chosen side
    ''' leaves `colorChange` unchanged.
    ''' </summary>
    Private Sub dgv_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellClick

        If e.RowIndex > -1 Then
            If e.ColumnIndex = 2 Then
                If dgv.Item(e.ColumnIndex, e.RowIndex).Style.BackColor <> Color.Aqua Then
                    colorChange = True
                End If
                dgv.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.Aqua
                dgv.Item(e.ColumnIndex + 1, e.RowIndex).Style.BackColor = Color.White
            ElseIf e.ColumnIndex = 3 Then
                If dgv.Item(e.ColumnIndex, e.RowIndex).Style.BackColor <> Color.Pink Then
                    colorChange = True
                End If
                dgv.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.Pink
                dgv.Item(e.ColumnIndex - 1, e.RowIndex).Style.BackColor = Color.White
            End If
        End If

    End Sub

    Private Sub btnUpd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpd.Click
        Dim DB As DAO.Database = Nothing
        Dim ws As DAO.Workspace = Nothing
        Dim i As Integer
        Dim strSql As String

        Dim empCd As String = ""
        Dim userIdChk As String = ""

        Dim bTransFlg As Boolean = False

        ' Any error jumps to ErrorPro, which shows it, closes and rolls back, and leaves the form
        ' open.
        On Error GoTo ErrorPro

        ' Replaces the door's whole DOORUSER set inside one workspace transaction: delete every
        ' row for the door, then insert one row per permitted user.
        If MsgBoxResult.Ok = MsgBox("開錠権限を更新しますか？", _
                                    MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Application.Info.Title) Then

            ws = DAODBEngine_definst.Workspaces(0)
            DB = ws.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=<DB_PASSWORD>")

            ws.BeginTrans()
            bTransFlg = True

            strSql = "DELETE FROM DOORUSER WHERE DOORNO = " & stSqlStrChk(doorNo, 0)
            DB.Execute(strSql, DAO.RecordsetOptionEnum.dbFailOnError)

            ' A row is saved only if column 2 is Aqua and column 5 has a USERSID, so rows added by
            ' `subCompareIdm`, which have no USERSID, are never inserted.
            For i = 0 To dgv.RowCount - 1
                If dgv.Item(2, i).Style.BackColor = Color.Aqua And _
                    stChkNull(dgv.Item(5, i).Value, 1) <> "" Then
                    strSql = "INSERT INTO DOORUSER(DOORNO,USERSID) VALUES (" & _
                        stSqlStrChk(doorNo, 0) & "," & _
                        stSqlStrChk(dgv.Item(5, i).Value, 0) & ")"

                    DB.Execute(strSql, DAO.RecordsetOptionEnum.dbFailOnError)
                    ' Builds the "/"-joined lists written back to the caller; for example, EMPCDs
                    ' A1 and B2 give "A1/B2/", which is trimmed to "A1/B2" below.
                    empCd = empCd & dgv.Item(0, i).Value & "/"
                    userIdChk = userIdChk & dgv.Item(5, i).Value & "/"
                End If
            Next

            '「/」を除去
            If empCd.Length > 0 Then
                empCd = empCd.Substring(0, empCd.Length - 1)
            End If
            If userIdChk.Length > 0 Then
                userIdChk = userIdChk.Substring(0, userIdChk.Length - 1)
            End If

            ' The caller's grid is updated only after the commit succeeds, so a failed insert
            ' leaves both the database and `dgv_DI` unchanged.
            ws.CommitTrans()
            bTransFlg = False

            ' Column 4 receives the code list and column 12 the USERSID list; column 12 is the
            ' format Load splits on "/" next time.
            frm.dgv_DI.Item(4, selectedIndex).Value = empCd
            frm.dgv_DI.Item(12, selectedIndex).Value = userIdChk
            isUpdate_DI = True

            DB.Close()
            DB = Nothing
            ws.Close()
            ws = Nothing

            '--ログ出力
            subOutputLog("扉情報：開錠権限を更新しました。", 0)

            ' Saved: closing asks nothing (under Mono, only a close re-enables the owner window).
            colorChange = False
            Me.Close()

        End If

        Exit Sub

ErrorPro:
        MsgBox("開錠権限の更新に失敗しました。" & vbCrLf & "ErrNo=" & Err.Number & ":" & Err.Description, MsgBoxStyle.Exclamation, My.Application.Info.Title)
        If Not IsNothing(DB) Then
            DB.Close()
            DB = Nothing
        End If
        If Not IsNothing(ws) Then
            ' Rollback runs only while the transaction is open; the flag is cleared right after
            ' the commit.
            If bTransFlg = True Then ws.Rollback()
            ws.Close()
            ws = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Order matters: `bExecOpenHistory` also returns the door type that `bBatchExtraction` needs
    ''' to choose the row format, and the extraction writes the file `bExecUserReg` sends.
    ''' </summary>
    Private Sub btnRwWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRwWrite.Click

        Dim sDoorType As Short

        If Not bExecOpenHistory(doorNo, sDoorType) Then
            Exit Sub
        End If

        If MsgBoxResult.Cancel = MsgBox("情報書き込みを行いますか？", _
                                        MsgBoxStyle.Information + MsgBoxStyle.OkCancel, My.Application.Info.Title) Then
            Exit Sub
        End If

        'バッチ抽出
        If Not bBatchExtraction(sDoorType) Then
            MsgBox("情報書き込みに失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Exit Sub
        End If

        'ユーザ登録
        If bExecUserReg() Then
            MsgBox("情報書き込みが完了しました。", MsgBoxStyle.Information, My.Application.Info.Title)
        Else
            MsgBox("情報書き込みに失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
        End If

    End Sub

    ''' <summary>
    ''' Returns False, after showing the ID, on the first Aqua row whose column 0 equals a collected
    ''' code; returns True when nothing matches. Codes are collected from Aqua rows where the column
    ''' 5 cell's `ToString` is empty.
    ''' </summary>
    Private Function bDuplicateCheck() As Boolean
        Dim aryEmpCd As New ArrayList
        Dim i As Integer
        Dim j As Integer

        'ArrayListに権限ありのEMPCDを格納する
        For i = 0 To dgv.RowCount - 1
            If dgv.Item(2, i).Style.BackColor = Color.Aqua And _
                dgv.Item(5, i).ToString = "" Then
                aryEmpCd.Add(dgv.Item(0, i).Value)
            End If
        Next

        ' Set before the search so that `Exit Function` on a match returns False.
        bDuplicateCheck = False

        ' 評価完了時処理
        If aryEmpCd.Count > 0 Then
            For i = 0 To dgv.RowCount - 1
                If dgv.Item(2, i).Style.BackColor = Color.Aqua Then
                    For j = 0 To aryEmpCd.Count - 1
                        If dgv.Item(0, i).Value = aryEmpCd.Item(j).ToString Then
                            ' 重複する乗務員コードを検出
                            MsgBox("重複したIDが存在します。" & vbCrLf & "ID=" & aryEmpCd.Item(j).ToString, MsgBoxStyle.Exclamation, My.Application.Info.Title)
                            Exit Function
                        End If
                    Next
                End If
            Next
        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes the temp CSV: a header line, two "#" lines, then one 32-character hex-prefixed line
    ''' per Aqua row. Always returns True once the file is written; returns False only when the grid
    ''' has no rows.
    ''' </summary>
    Private Function bBatchExtraction(Optional ByRef sDoorType As Short = Nothing) As Boolean
        Dim flg As Boolean = False
        Dim fileNo As Short

        stFile = System.IO.Path.GetTempPath() & "temp.csv"

        '件数カウント
        Dim j As Integer = 0
        Dim i As Integer
        ' `j` counts every Aqua row and becomes the first header field; `bExecUserReg` rejects a
        ' count above 1000.
        For i = 0 To dgv.RowCount - 1
            If dgv.Item(2, i).Style.BackColor = Color.Aqua Then
                j = j + 1
            End If
        Next

        If dgv.RowCount < 1 Then
            '存在しない場合
            MsgBox("データが存在しません。", MsgBoxStyle.Information, My.Application.Info.Title)
            Exit Function
        End If

        '長さを調査する
        Dim userCodeLen As Short
        Dim strBuf As String

        ' The code length is taken from the first grid row only and is half of what `gfLenBB`
        ' returns; for example, 16 gives 8. All three branches compute it the same way.
        Select Case tSysInfo.DataType
            Case 0, 2
                'Mifareの場合
                userCodeLen = gfLenBB(dgv.Item(0, 0).Value) / 2

            Case Else
                'SSFCの場合
                If tSysInfo.SSFCFlg = 0 Then
                    'DBの乗務員コード(Ascii)のバイト長を復号後(Unicode)に変換
                    userCodeLen = gfLenBB(dgv.Item(0, 0).Value) / 2
                Else
                    'BITの場合(ノートラの16進変換)
                    userCodeLen = gfLenBB(dgv.Item(0, 0).Value) / 2
                End If
        End Select

        'ファイルオープン
        fileNo = FreeFile()
        FileOpen(fileNo, stFile, OpenMode.Output)

        'ヘッダファイル　=> 0x0000, 0x0001, 0x8000, 64x件数, CsvLen  
        Dim dtNow As Date = Now
        ' Header fields in order: row count, two fixed values, DataType as two digits after "0x",
        ' the code length, then year, month, day, hour, minute and second as separate fields.
        PrintLine(fileNo, j & ", 0x0000, 0x0001, 0x" & VB6.Format(tSysInfo.DataType, "00") & ", " & userCodeLen & ", " & VB6.Format(dtNow, "yyyy") & "," & VB6.Format(dtNow, "mm") & "," & VB6.Format(dtNow, "dd") & ", " & VB6.Format(dtNow, "hh") & "," & VB6.Format(dtNow, "nn") & "," & VB6.Format(dtNow, "ss"))

        PrintLine(fileNo, "###############")
        PrintLine(fileNo, "###############")

        For i = 0 To dgv.RowCount - 1
            If dgv.Item(2, i).Style.BackColor = Color.Aqua Then
                Select Case tSysInfo.DataType
                    Case 0, 2
                        ' Pads with "0" to 32 characters; for example, an 8-character IDM gets 24
                        ' zeros. Values must be 32 characters or fewer, because `New String`
                        ' rejects a negative count.
                        strBuf = dgv.Item(0, i).Value & _
                              New String("0", 32 - Len(dgv.Item(0, i).Value))

                    Case Else
                        '乗務員コード(Unicode)文字列をAscii列に変換(ノートには関係しない)
                        If tSysInfo.SSFCFlg = 0 Then
                            strBuf = stChrToAsc(dgv.Item(0, i).Value)
                            strBuf = strBuf & New String("0", 32 - Len(strBuf))
                        Else
                            ' With SSFCFlg non-zero, door type 0 sends the stored ENCRYPTID. Other
                            ' door types send the converted code padded with "f" to 28 characters
                            ' and then "0" to 32; for example, a 10-character result gets 18 "f"
                            ' and 4 "0".
                            If sDoorType = 0 Then
                                strBuf = dgv.Item(6, i).Value & _
                                            New String("0", 32 - Len(dgv.Item(6, i).Value))
                            Else
                                '打刻側で打ち込んだ番号をASCII⇒unicode⇒16進化
                                strBuf = stChrToAsc(CStr(dgv.Item(0, i).Value))
                                strBuf = strBuf & New String("f", 28 - Len(strBuf))
                                strBuf = strBuf & New String("0", 32 - Len(strBuf))
                            End If
                        End If
                End Select

                PrintLine(fileNo, "0x" & strBuf)
            End If
        Next

        FileClose(fileNo)

        flg = True

        Return flg
    End Function

    ''' <summary>
    ''' Needs `stFile` already written by `bBatchExtraction`. Rejects a header count above 1000,
    ''' then writes the command and file path into the parameter file and runs the external program
    ''' on it for this door.
    ''' </summary>
    Private Function bExecUserReg() As Boolean
        bExecUserReg = False

        '取得するIDMのファイルを指定する
        Dim filNo As Short
        Dim rtn As Integer

        filNo = FreeFile()
        FileOpen(filNo, stFile, OpenMode.Input)

        If Not EOF(filNo) Then
            Dim str As String
            Dim strBuf() As String

            'DBの行数読み込み   
            str = LineInput(filNo)

            strBuf = Split(str, ",")

            ' `CInt` of the first comma field is the row count written by `bBatchExtraction`.
            If CInt(strBuf(0)) > 1000 Then
                MsgBox(stFile & "の登録数が1000件以上になるため中止します。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                FileClose(filNo)
                GoTo Ret
            End If
        End If

        FileClose(filNo)

        'パラメータファイル作成　=> 0x3200, ファイルパス
        Dim paramFile As String = tSysInfo.DefaultLogDir & "E_Locker_Param.txt"

        filNo = FreeFile()
        FileOpen(filNo, paramFile, OpenMode.Output)

        PrintLine(filNo, CMD_USER_SET)

        PrintLine(filNo, stFile)

        FileClose(filNo)

        'Secure3のパスを連結
        Dim exePathAdd As String

        'Secureファイル情報取得(Secure,Secure_CSV,今日日付)
        exePathAdd = stAddQuotesToFN(paramFile)

        'バッチ停止 
        rtn = lRunExe(exePathAdd, doorNo, False)

        ' The temp CSV is deleted only on a zero return; on any error it stays in place and the
        ' function returns False.
        Select Case rtn
            Case Is = 0
                ' 正常終了
                Kill(stFile)

                bExecUserReg = True

            Case Else
                ' エラー発生

                MsgBox(tSysInfo.exePath & "の実行でエラーが発生しました。" & vbCrLf & _
                    "ErrNo=" & rtn, MsgBoxStyle.Exclamation, My.Application.Info.Title)

        End Select

' Reached through `GoTo` when the count limit is hit, returning the False set at the start.
Ret:

        Exit Function

    End Function

    ''' <summary>
    ''' `sDoorType` is filled by `bExecUserGet` and handed to `subCompareIdm` so both use the same
    ''' door type.
    ''' </summary>
    Private Sub btnRwRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRwRead.Click

        Dim sDoorType As Short

        If MsgBoxResult.Cancel = MsgBox("情報読み取りを行いますか？", _
                                        MsgBoxStyle.Information + MsgBoxStyle.OkCancel, My.Application.Info.Title) Then
            Exit Sub
        End If

        'ユーザ取得
        If Not bExecUserGet(sDoorType) Then
            MsgBox("情報読み取りに失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
        Else
            MsgBox("情報読み取りが完了しました。", MsgBoxStyle.Information, My.Application.Info.Title)
            subCompareIdm(sDoorType)
        End If

    End Sub

    ''' <summary>
    ''' Asks the external program to write the door's user list into the temp CSV, checks that the
    ''' file appeared, and reads DOORTYPE for the door. The file is left in place for
    ''' `subCompareIdm`, which deletes it.
    ''' </summary>
    Private Function bExecUserGet(Optional ByRef sDoorType As Short = Nothing) As Boolean
        bExecUserGet = False

        '取得するIDMのファイルを指定する
        stFile = System.IO.Path.GetTempPath() & "temp.csv"

        'パラメータファイル作成　=> 0x1100, ファイルパス 

        Dim fileNo As Short
        Dim rtn As Integer
        Dim DB As DAO.Database
        Dim Rs As DAO.Recordset
        Dim strSql As String

        Dim paramFile As String = tSysInfo.DefaultLogDir & "E_Locker_Param.txt"

        fileNo = FreeFile()
        FileOpen(fileNo, paramFile, OpenMode.Output)

        ' The parameter file holds the command on its first line and the data file path on its
        ' second; `subCompareIdm` reads that second line back.
        PrintLine(fileNo, CMD_USER_GET)

        PrintLine(fileNo, stFile)

        FileClose(fileNo)

        'Secure3のパスを連結
        Dim exePathAdd As String

        'Secureファイル情報取得(Secure,Secure_CSV,今日日付)
        exePathAdd = stAddQuotesToFN(paramFile)

        'バッチ停止 
        rtn = lRunExe(exePathAdd, doorNo, True)
        Select Case rtn
            Case Is = 0
                '正常終了   
            Case Else
                'エラー発生
                MsgBox(tSysInfo.exePath & "の実行でエラーが発生しました。" & vbCrLf & _
                    "ErrNo=" & rtn, MsgBoxStyle.Exclamation, My.Application.Info.Title)
                Exit Function
        End Select

        ' A zero exit code alone is not enough; the result file must also exist.
        If Dir(stFile) = "" Then
            ' 返答なし
            MsgBox(stFile & "が存在しません。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            subOutputLog(stFile & "が存在しません。", 1)
            Exit Function
        End If

        DB = Nothing
        Rs = Nothing

        Try
            ' If no DOORS row matches, the field read raises, and the exception propagates after
            ' the Finally block closes both objects.
            strSql = "SELECT DOORTYPE FROM DOORS WHERE DOORNO=" & stSqlStrChk(doorNo, 0)
            DB = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=<DB_PASSWORD>")
            Rs = DB.OpenRecordset(strSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

            sDoorType = stChkNull(Rs.Fields("DOORTYPE").Value, 0)
        Finally
            If Not IsNothing(Rs) Then
                Rs.Close()
                Rs = Nothing
            End If
            If Not IsNothing(DB) Then
                DB.Close()
                DB = Nothing
            End If
        End Try

        bExecUserGet = True

    End Function

    ''' <summary>
    ''' Marks column 4 of each grid row that appears in the temp CSV named in the parameter file,
    ''' and appends any unknown code as a new row. It must run straight after `bExecUserGet`,
    ''' because every exchange overwrites the shared parameter file.
    ''' </summary>
    Private Sub subCompareIdm(Optional ByRef sDoorType As Short = Nothing)
        Dim fileNo As Short

        Dim paramFile As String = tSysInfo.DefaultLogDir & "E_Locker_Param.txt"

        fileNo = FreeFile()
        FileOpen(fileNo, paramFile, OpenMode.Input)

        Dim str As String
        Dim strBuf() As String
        Dim i As Integer
        Dim j As Integer
        Dim userCodeLen As Short
        Dim csvLen As Short

        ' パラメータファイルから情報取得
        ' コマンド行は読み飛ばす
        str = LineInput(fileNo)
        paramFile = LineInput(fileNo)

        FileClose(fileNo)

        FileOpen(fileNo, paramFile, OpenMode.Input)

        If Not EOF(fileNo) Then
            ' ヘッダ行読み込み  
            str = LineInput(fileNo)
            strBuf = Split(str, ",")
            ' Field 3 is read as hex after removing "0x", and field 4 times 2 gives the number of
            ' characters kept from each data line; for example, " 8" gives 16. Data lines shorter
            ' than that make `Substring` raise.
            userCodeLen = CShort("&H" & Replace(strBuf(3), "0x", ""))
            csvLen = CShort(strBuf(4)) * 2
        End If

        ' 行数取得
        Dim iMaxLineCnt2 As Short

        ' With the default "1" the loop skips nothing after the header; for example, a value of 3
        ' skips two more lines, such as the two "#" lines `bBatchExtraction` writes.
        iMaxLineCnt2 = CShort(stGetIni("SYSTEMINFO", "ReadCsvHead", tSysInfo.AppPath & "SecureStorage.ini", "1"))

        For i = 2 To iMaxLineCnt2
            If Not EOF(fileNo) Then str = LineInput(fileNo)
        Next

        ' まず全てXをつけておく
        For i = 0 To dgv.RowCount - 1
            dgv.Item(4, i).Value = ""
            dgv.Item(4, i).Style.BackColor = Color.White
        Next

        Do Until EOF(fileNo)
            ' These are declared inside the loop but not reset by it, so `flgHit` is cleared
            ' explicitly on each line.
            Dim flgHit As Boolean
            Dim idmStr As String
            Dim dgvIdmStr As String
            '初期化
            flgHit = False

            str = LineInput(fileNo)

            ' The header's type field is matched against the same 0 and 2 values that
            ' `tSysInfo.DataType` uses elsewhere.
            Select Case userCodeLen
                'Mifreもしくは旧ノートラかどうか
                Case 0, 2
                    'Mifreもしくは旧ノートラ   
                    idmStr = Trim(Replace(str, "0x", "")).Substring(0, csvLen)

                Case Else
                    'SSFCの場合
                    'DBの乗務員コードはstringなのでAscii⇒Unicodeへ変換

                    If tSysInfo.SSFCFlg = 0 Then
                        idmStr = Trim(Replace(str, "0x", "")).Substring(0, csvLen)
                        idmStr = stAscToChr(idmStr)
                    Else
                        If sDoorType = 0 Then
                            'BITの場合
                            '新ノートルの場合
                            'ログは９つ取ってくるため先頭から部分を取り出す
                            idmStr = Trim(Replace(str, "0x", ""))
                            ' Only the "00" pairs of the trailing padding are removed before
                            ' comparing with column 6.
                            Do While Strings.Right(idmStr, 2) = "00"
                                idmStr = Strings.Left(idmStr, Len(idmStr) - 2)
                            Loop

                        Else
                            '従来ノートル　従来SSFCの場合
                            idmStr = Trim(Replace(str, "0x", "")).Substring(0, csvLen)
                            ' Lowercases and then removes every "ff" and "00" pair anywhere in the
                            ' text; for example, "a1b2ffff00000000" becomes "a1b2" before
                            ' `stAscToChr`.
                            idmStr = Replace(StrConv(idmStr, vbLowerCase), "ff", "")
                            idmStr = Replace(StrConv(idmStr, vbLowerCase), "00", "")
                            idmStr = stAscToChr(idmStr)
                        End If
                    End If


            End Select

            ' Picks the grid column that matches how `idmStr` was decoded: column 6 for SSFCFlg
            ' non-zero with door type 0, otherwise column 0. The comparison is an exact string
            ' match.
            For j = 0 To dgv.RowCount - 1
                '開錠登録済のIDMかDBをにらめっこ
                'Mifreもしくは旧ノートラかどうか
                Select Case userCodeLen
                    Case 0, 2
                        'Mifreもしくは旧ノートか
                        'Mifreの場合
                        dgvIdmStr = dgv.Item(0, j).Value

                    Case Else
                        'SSFCの場合
                        'dgv側は打ち込んだ乗務員コード、戻り文字列はBASE64のため生体認証SSFCのための修正

                        If tSysInfo.SSFCFlg = 0 Then
                            dgvIdmStr = dgv.Item(0, j).Value
                        Else
                            If sDoorType = 0 Then
                                dgvIdmStr = dgv.Item(6, j).Value
                            Else
                                dgvIdmStr = dgv.Item(0, j).Value
                            End If
                        End If
                End Select


                '認証登録されてるIDMがDBに一致する場合
                If dgvIdmStr = idmStr Then
                    dgv.Item(4, j).Value = "あり"
                    dgv.Item(4, j).Style.BackColor = Color.Aqua
                    flgHit = True
                    Exit For
                End If
            Next

            ' An unmatched code is appended as a row with a Pink column 3 and no USERSID, so
            ' `btnUpd_Click` never saves it.
            If Not flgHit Then
                '新規で追加した場合
                dgv.RowCount = dgv.RowCount + 1
                dgv.Item(0, dgv.RowCount - 1).Value = idmStr
                dgv.Item(2, dgv.RowCount - 1).Value = "あり"
                dgv.Item(3, dgv.RowCount - 1).Value = "なし"
                dgv.Item(3, dgv.RowCount - 1).Style.BackColor = Color.Pink
                dgv.Item(4, dgv.RowCount - 1).Value = "あり"
                dgv.Item(4, dgv.RowCount - 1).Style.BackColor = Color.Aqua
            End If
        Loop

        FileClose(fileNo)

        ' Deletes the path in `stFile`, which `bExecUserGet` set to the same temp CSV read above.
        Kill(stFile)

    End Sub

    ''' <summary>
    ''' Requests the door's unlock history into a timestamped file under a per-door folder and
    ''' treats that file's existence as proof the device answered. It then deletes the file and
    ''' returns the door type through `sDoorType`.
    ''' </summary>
    Private Function bExecOpenHistory(ByVal iDoorNo As Short, Optional ByRef sDoorType As Short = Nothing) As Boolean
        bExecOpenHistory = False

        '取得するIDMのファイルを指定する
        Dim fileNo As Short

        'パラメータファイル作成　=> 0x1000, ファイルパス 
        Dim paramFile As String = tSysInfo.DefaultLogDir & "E_Locker_Param.txt"

        '取得するIDMのファイルを指定する
        If Dir(tSysInfo.DefaultLogDir & CStr(iDoorNo), FileAttribute.Directory) = "" Then
            MkDir(tSysInfo.DefaultLogDir & CStr(iDoorNo))
        End If
        ' A local that hides the `stFile` field, so this history request leaves the shared temp
        ' CSV path untouched. The name is the date, time and door number, for example
        ' "<yyyymmdd><hhnnss>_5_E_Locker_Log.csv".
        Dim stFile As String = tSysInfo.DefaultLogDir & CStr(iDoorNo) & "\" & VB6.Format(Today, "YYYYMMDD") & VB6.Format(TimeOfDay, "HHNNSS") & "_" & CStr(iDoorNo) & "_E_Locker_Log.csv"

        Dim rtn As Integer
        Dim DB As DAO.Database
        Dim Rs As DAO.Recordset
        Dim strSql As String

        fileNo = FreeFile()
        FileOpen(fileNo, paramFile, OpenMode.Output)

        PrintLine(fileNo, CMD_HIST_GET)

        PrintLine(fileNo, stFile)

        FileClose(fileNo)

        'Secure3のパスを連結
        Dim exePathAdd As String

        'Secureファイル情報取得(Secure,Secure_CSV,今日日付)
        exePathAdd = stAddQuotesToFN(paramFile)

        'バッチ停止 
        rtn = lRunExe(exePathAdd, iDoorNo, True)
        Select Case rtn
            Case Is = 0
                '正常終了

            Case Else
                '異常終了
                MsgBox(tSysInfo.exePath & "の実行でエラーが発生しました。" & vbCrLf & _
                    "ErrNo=" & rtn, MsgBoxStyle.Exclamation, My.Application.Info.Title)

                Exit Function

        End Select

        If Dir(stFile) = "" Then
            ' 返答なし
            MsgBox(stFile & "が存在しません。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            subOutputLog(stFile & "が存在しません。", 1)
            Exit Function
        End If

        ' Only the file's existence is used; its contents are never read before it is deleted.
        Kill(stFile)

        DB = Nothing
        Rs = Nothing

        Try
            strSql = "SELECT DOORTYPE FROM DOORS WHERE DOORNO=" & stSqlStrChk(iDoorNo, 0)
            DB = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=<DB_PASSWORD>")
            Rs = DB.OpenRecordset(strSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

            sDoorType = stChkNull(Rs.Fields("DOORTYPE").Value, 0)
        Finally
            If Not IsNothing(Rs) Then
                Rs.Close()
                Rs = Nothing
            End If
            If Not IsNothing(DB) Then
                DB.Close()
                DB = Nothing
            End If
        End Try

        bExecOpenHistory = True
    End Function


End Class
