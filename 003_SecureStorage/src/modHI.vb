' Drives the screen for door unlock history: it fills and resets the search controls, reads
' history either through an external program or directly from a card on a PaSoRi reader, and shows
' or exports the stored records. Both read paths run through bExecOpenHistory, which writes a
' per-door CSV log file, checks that the file exists, and returns the door's DOORTYPE. The callers
' then pass the door number and that type to subGetOpenHistoryList and refresh the list.
' stGetSearchCondition_HI builds the SQL on OPENHISTWORK from the form controls, and
' subOutputExcel_HI writes that query's rows to a new Excel workbook.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module modHI
    ''' <summary>
    ''' Fills the combo boxes before clearing. subClear_HI sets SelectedIndex = 0 on them, which
    ''' needs each combo to hold at least one item.
    ''' </summary>
    Public Sub subInit_HI(ByRef frm As frmMain)

        With frm
            Call subSetCmb_EmpNm(.cmbUserName_HI)
            Call subSetCmb_DoorNo(.cmbDoorNo_HI)
            Call subSetCmb_VldFlg(.cmbVldFlg_HI)
            Call subSetCmb_CertFlg(.cmbCertFlg_HI)
        End With

        Call subClear_HI(frm)

    End Sub


    ''' <summary>
    ''' Index 0 of the door combo counts as "nothing selected": bInputCheck_HI rejects it, and
    ''' stGetSearchCondition_HI adds no door filter for it.
    ''' </summary>
    Public Sub subClear_HI(ByRef frm As frmMain)

        With frm
            .txtIdm_HI.Text = ""
            .cmbUserName_HI.SelectedIndex = 0
            .cmbDoorNo_HI.SelectedIndex = 0
            .txtId_HI.Text = ""
            .txtUserKanaName_HI.Text = ""
            .cmbVldFlg_HI.SelectedIndex = 0
            .txtExpDate_HI.Text = ""
            .cmbCertFlg_HI.SelectedIndex = 0
            .txtRemark_HI.Text = ""

            ' Checking the "0" buttons makes stMakeLikeCondition build exact "=" matches, so a
            ' cleared form searches by equality until the user picks the other option.
            .rbtnIdm0_HI.Checked = True
            .rbtnUserName0_HI.Checked = True
            .rbtnDoorNo0_HI.Checked = True
            .rbtnRemark0_HI.Checked = True
            .rbtnUserKanaName0_HI.Checked = True
            .rbtnId0_HI.Checked = True

            ' Empties the grid without touching the work table. The rows come back only when a
            ' search or read refreshes the list.
            .dgv_HI.RowCount = 0

        End With

    End Sub

    '汎用関数にリンクで飛ぶ
    Public Sub subSearch_HI(ByVal frm As frmMain)

        ' Passes True, so the search honours the IDm and name filters rather than only the
        ' latest-flag rows.
        Call subGetOpenHistList(frm, True)

    End Sub

    'カードから開錠履歴を読込み、画面に表示する
    Public Sub subGetHistFromCard_HI(ByVal frm As frmMain)
        Dim doortype As Short = 0

        ' Nothing happens unless a door is selected and the user confirms with OK. Cancel leaves
        ' the list as it was.
        If bInputCheck_HI(frm) = True Then
            If MsgBoxResult.Ok = MsgBox("扉番号:　　　　　　[" & frm.cmbDoorNo_HI.Text & "]" & vbCrLf _
                     & "から読み込んだ「履歴採取カード」を、パソリに置いたまま、" & vbCrLf _
                     & "「ＯＫ」ボタンを押してください。" _
                     , MsgBoxStyle.Question + MsgBoxStyle.OkCancel, My.Application.Info.Title) Then

                '読込み処理
                If bExecOpenHistory(frm, True, doortype) = False Then
                    Exit Sub
                End If

                '一覧表示更新
                Dim doorNo As Short = CShort(VB6.GetItemData(frm.cmbDoorNo_HI, frm.cmbDoorNo_HI.SelectedIndex))

                ' doortype was filled ByRef by bExecOpenHistory from DOORS.DOORTYPE; a failed read
                ' has already exited above.
                Call subGetOpenHistoryList(doorNo, doortype)
                Call subGetOpenHistList(frm, False)

            End If
        End If

    End Sub

    '開錠履歴検索処理（パソリ／カード）
    '2014/03/06 重複コード部分共通メソッド切り出し start
    Private Function bExecOpenHistory(ByVal frm As frmMain, bflg As Boolean, Optional ByRef sDoorType As Short = 0) As Boolean
        ' Returns False through every Exit Function, because the function result defaults to
        ' False, and returns True only after the log file exists and DOORTYPE has been read. If
        ' the DOORTYPE query throws, the Finally block still closes the recordset and database,
        ' and the exception passes to the caller.
        Dim filename As String
        Dim ret As Integer
        Dim FNum As Short
        Dim sqlDoor As String
        Dim logfile As String = ""
        Dim readcsvpath As String = tSysInfo.DefaultLogDir & "E_Locker_Param.txt"
        Dim doorno As Short = CShort(VB6.GetItemData(frm.cmbDoorNo_HI, frm.cmbDoorNo_HI.SelectedIndex))

        Dim dbs As DAO.Database = Nothing   'DBオブジェクト
        Dim rcd As DAO.Recordset = Nothing  'リクエストオブジェクト


        '2014/03/06 重複コード部分共通メソッドに切り出し start
        If Dir(tSysInfo.DefaultLogDir & CStr(doorno), vbDirectory) = "" Then
            ' Each door gets its own subfolder under DefaultLogDir, created on first use.
            Call MkDir(tSysInfo.DefaultLogDir & CStr(doorno))
        End If

        ' For door 3, the name is "<DefaultLogDir>3\" followed by the date and time stamp, then
        ' "_3_E_Locker_Log.csv". The time stamp keeps repeated reads apart to the second.
        logfile = tSysInfo.DefaultLogDir & CStr(doorno) & "\" & VB6.Format(Today, "YYYYMMDD") & VB6.Format(TimeOfDay, "HHNNSS") & "_" & doorno & "_E_Locker_Log.csv"

        ' Overwrites the parameter file with two lines: the history command, then the target log
        ' path. The file is written in both modes, but only the external program path hands it on
        ' (through lRunExe); the card path writes to logfile directly.
        FNum = FreeFile()
        FileOpen(FNum, readcsvpath, OpenMode.Output)
        '0.5秒停止
        PrintLine(FNum, CMD_HIST_GET)
        PrintLine(FNum, logfile)
        FileClose(FNum)
        '2014/03/04 delete start
        ChDir(tSysInfo.AppPath)
        ' bflg False runs the external program with the quoted parameter file and the door number,
        ' and any nonzero return counts as failure. bflg True reads the card itself through
        ' bReadFelica.
        If bflg = False Then
            filename = stAddQuotesToFN(readcsvpath)
            ret = lRunExe(filename, doorno, True)
            If ret <> 0 Then
                MsgBox(tSysInfo.exePath & "の実行でエラーが発生しました。" & vbCrLf & _
                       "ErrNo=" & ret _
                       , MsgBoxStyle.Exclamation, My.Application.Info.Title)
                ' Leaving here returns the default False, so the caller skips the list refresh.
                Exit Function
            End If
        Else
            If bReadFelica(tSysInfo.AppPath & "FelsLib.ini", logfile) = False Then
                MsgBox("カードからの履歴取得でエラーが発生しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                Exit Function
            End If
        End If
        '2014/03/04 delete end

        'ファイルの存在チェック
        If Dir(logfile) = "" Then
            ' bReadFelica returns True without writing a file when the card holds no history, so
            ' this check is what reports that case.
            MsgBox(logfile & "が存在しません。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Call subOutputLog(logfile & "が存在しません。", 1)
            Exit Function
        End If

        '2014/03/06 重複コード部分共通メソッドに切り出し 0 start
        Try

            '開錠履歴検索処理
            sqlDoor = "SELECT DOORTYPE FROM DOORS WHERE DOORNO=" & stSqlStrChk(doorno, 0)

            dbs = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=YOUR_DB_PASSWORD")     'データベースオープン
            rcd = dbs.OpenRecordset(sqlDoor, DAO.RecordsetTypeEnum.dbOpenSnapshot)    'リクエスト取得

            ' stChkNull is given 0 here, and the result lands in the ByRef sDoorType that the
            ' callers pass on to subGetOpenHistoryList.
            sDoorType = stChkNull(rcd.Fields("DOORTYPE").Value, 0)

        Finally
            ' Each object is checked for Nothing first, so cleanup also works when OpenDatabase or
            ' OpenRecordset failed part-way.
            With rcd
                If Not IsNothing(rcd) Then
                    rcd.Close()
                    rcd = Nothing
                End If
            End With

            With dbs
                If Not IsNothing(dbs) Then
                    dbs.Close()
                    dbs = Nothing
                End If
            End With
        End Try
        '2014/03/06 重複コード部分共通メソッドに切り出し 0 end
        Return True
    End Function
    '2014/03/06 重複コード部分共通メソッド切り出し end

    '扉番号の選択チェック
    Public Function bInputCheck_HI(ByVal frm As frmMain) As Boolean

        ' SelectedIndex -1 (no item) and 0 (the first entry, the cleared state) are both rejected,
        ' and focus moves to the combo.
        Dim b As Boolean = False

        If frm.cmbDoorNo_HI.SelectedIndex <= 0 Then
            MsgBox("扉番号を選択してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            frm.cmbDoorNo_HI.Focus()
        Else
            b = True
        End If

        Return b

    End Function

    '条件から開錠履歴管理ワークのデータを取得し、Excelに書き出す
    Public Sub subOutputExcel_HI(ByVal frm As frmMain)

        ' Excel is late-bound through CreateObject, so every call on ex, exBook and exSheets is
        ' resolved at run time under Option Strict Off.
        Dim ex As Object = Nothing, exBook As Object = Nothing, exSheets As Object = Nothing '2014/04/09 //ID:0000226 add

        Dim exVersion As Object

        Dim sSaveFileName As String

        Dim dbs As DAO.Database = Nothing   'DBオブジェクト
        Dim rcd As DAO.Recordset = Nothing  'リクエストオブジェクト

        Dim strSQL As String    'SQL文

        'sFNameは保存ファイル名を取得するために使用
        Dim sfname As SaveFileDialog = New SaveFileDialog()

        sfname.InitialDirectory = "C:\"
        sfname.Filter = _
            "Excelファイル|*.xls;*.xlsx|すべて|*.*"
        sfname.Title = _
            "保存先のファイルを選択してください"

        ' Cancelling the save dialog skips the whole export, so no Excel instance is started.
        If sfname.ShowDialog() = DialogResult.OK Then

            Try

                ex = CreateObject("Excel.Application")
                ex.visible = False

                'Workbooks.Add 新しいワークブックを追加
                exBook = ex.Workbooks.add
                'sheets(1) 先頭のシートを取得
                exSheets = ex.sheets(1)

                'Excel書き込み
                '2014.4.07 保存ファイル名は以下のフォームから取得
                sSaveFileName = sfname.FileName

                ' True applies the IDm and name filters as well as the door filter, matching a
                ' normal search rather than the latest-flag view.
                strSQL = stGetSearchCondition_HI(frm, True)

                dbs = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=YOUR_DB_PASSWORD")    'データベースオープン
                rcd = dbs.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)   'リクエスト取得

                Call subSetValueForExcel(exSheets, rcd)

                ' Turning alerts off lets SaveAs replace an existing file of the chosen name
                ' without Excel prompting.
                ex.DisplayAlerts = False

                exVersion = ex.Version
                ' Only Excel versions "12.0" and "14.0" get the explicit format argument 56 (the
                ' existing comment's XLS output). Any other version saves in its default format.
                If (exVersion = "12.0") OrElse (exVersion = "14.0") Then
                    exBook.SaveAs(sSaveFileName, 56)    'リボンでExcel 2007 の①XLS 出力形式指定
                Else
                    exBook.SaveAs(sSaveFileName)
                End If
                MsgBox("Excel書き出しが完了しました。", MsgBoxStyle.Information, My.Application.Info.Title)

            Catch exc As Exception
                MsgBox(exc.ToString)
            Finally

                ' Cleanup runs from sheet to workbook to application, then the DAO objects. The
                ' workbook is closed without saving again, and Excel is quit, so no hidden
                ' instance is left after an error.
                If Not IsNothing(exSheets) Then
                    subReleaseComObject(exSheets)
                    exSheets = Nothing
                End If

                If Not IsNothing(exBook) Then
                    exBook.Close(False)
                    subReleaseComObject(exBook)
                    exBook = Nothing
                End If

                If Not IsNothing(ex) Then
                    ex.Quit()
                    subReleaseComObject(ex)
                    ex = Nothing
                End If

                With rcd
                    If Not IsNothing(rcd) Then
                        rcd.Close()
                        rcd = Nothing
                    End If
                End With

                With dbs
                    If Not IsNothing(dbs) Then
                        dbs.Close()
                        dbs = Nothing
                    End If
                End With

                ' Forces a full collection so that the released COM wrappers are finalised and the
                ' Excel process can end.
                GC.Collect(2)

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Writes a header row and one bordered row per record, from the recordset's current position
    ''' to EOF, leaving the recordset at EOF. Each Range, Cell and Border object is released right
    ''' after use so Excel is not held open by stray references.
    ''' </summary>
    Private Sub subSetValueForExcel(ByRef objSheets As Object, ByRef oRec As DAO.Recordset)

        Dim myRange As Object = Nothing         'エクセルのセル範囲
        Dim myBorderWork As Object = Nothing    '罫線操作用Object
        Dim row As Integer                      'Excel書き込みのカレント行

        myRange = objSheets.Range("A:H")            'エクセル上の列A～Hを指定

        '書式設定（ここではセルの書式を表示形式の「文字列」に設定します）
        myRange.NumberFormatLocal = "@"
        ' Text format "@" on columns A to H is set before any values, so IDm hex strings and times
        ' are stored as typed rather than converted to numbers or dates.
        subReleaseComObject(myRange)
        myRange = Nothing

        '見出セルを印刷する(行単位）
        myRange = objSheets.Range("A1:H1")            'エクセル上の列A～Hを指定

        '罫線を引く
        myBorderWork = myRange.Borders(8)
        ' The same five border indexes, each with LineStyle 1, are applied to the header row here
        ' and to every data row in the loop below.
        myBorderWork.LineStyle = 1
        subReleaseComObject(myBorderWork)
        myBorderWork = Nothing
        myBorderWork = myRange.Borders(7)
        myBorderWork.LineStyle = 1
        subReleaseComObject(myBorderWork)
        myBorderWork = Nothing
        myBorderWork = myRange.Borders(9)
        myBorderWork.LineStyle = 1
        subReleaseComObject(myBorderWork)
        myBorderWork = Nothing
        myBorderWork = myRange.Borders(10)
        myBorderWork.LineStyle = 1
        subReleaseComObject(myBorderWork)
        myBorderWork = Nothing
        myBorderWork = myRange.Borders(11)
        myBorderWork.LineStyle = 1
        subReleaseComObject(myBorderWork)
        myBorderWork = Nothing

        subReleaseComObject(myRange)
        myRange = Nothing

        ' The header order must match the field order written in the loop: DOORNO, NOTES,
        ' HISTTIME, IDM, EMPNM, STATUS, CARDCATEGORY, HISTGETTIME.
        myRange = objSheets.Cells(1, 1)

        myRange.value = "扉番号"

        subReleaseComObject(myRange)
        myRange = Nothing
        myRange = objSheets.Cells(1, 2)

        myRange.value = "備考"

        subReleaseComObject(myRange)
        myRange = Nothing
        myRange = objSheets.Cells(1, 3)

        myRange.value = "開錠時刻"

        subReleaseComObject(myRange)
        myRange = Nothing
        myRange = objSheets.Cells(1, 4)

        myRange.value = strUSERID

        subReleaseComObject(myRange)
        myRange = Nothing
        myRange = objSheets.Cells(1, 5)

        myRange.value = "氏名"

        subReleaseComObject(myRange)
        myRange = Nothing
        myRange = objSheets.Cells(1, 6)

        myRange.value = "状態"

        subReleaseComObject(myRange)
        myRange = Nothing
        myRange = objSheets.Cells(1, 7)

        myRange.value = "カード分類"

        subReleaseComObject(myRange)
        myRange = Nothing
        myRange = objSheets.Cells(1, 8)

        myRange.value = "履歴取得日"

        subReleaseComObject(myRange)
        myRange = Nothing

        ' Data starts under the header, so the first record goes to row 2 and N records fill rows
        ' 2 to N+1.
        row = 2

        'オブジェクト取得のための条件でオープンしたレコードセットの全件数生成する
        Do Until oRec.EOF

            myRange = objSheets.Range("A" & row & ":H" & row)   'エクセル上の列A～Hを指定

            myBorderWork = myRange.Borders(8) '罫線
            myBorderWork.LineStyle = 1
            subReleaseComObject(myBorderWork)
            myBorderWork = Nothing
            myBorderWork = myRange.Borders(7)
            myBorderWork.LineStyle = 1
            subReleaseComObject(myBorderWork)
            myBorderWork = Nothing
            myBorderWork = myRange.Borders(9)
            myBorderWork.LineStyle = 1
            subReleaseComObject(myBorderWork)
            myBorderWork = Nothing
            myBorderWork = myRange.Borders(10)
            myBorderWork.LineStyle = 1
            subReleaseComObject(myBorderWork)
            myBorderWork = Nothing
            myBorderWork = myRange.Borders(11)
            myBorderWork.LineStyle = 1
            subReleaseComObject(myBorderWork)
            myBorderWork = Nothing
            subReleaseComObject(myRange)
            myRange = Nothing


            myRange = objSheets.Cells(row, 1)

            ' Each field goes through stChkNull with 1 before it is written to the cell.
            myRange.value = stChkNull(oRec.Fields("DOORNO").Value, 1)

            subReleaseComObject(myRange)
            myRange = Nothing

            myRange = objSheets.Cells(row, 2)

            myRange.value = stChkNull(oRec.Fields("NOTES").Value, 1)

            subReleaseComObject(myRange)
            myRange = Nothing

            myRange = objSheets.Cells(row, 3)

            myRange.value = stChkNull(oRec.Fields("HISTTIME").Value, 1)

            subReleaseComObject(myRange)
            myRange = Nothing

            myRange = objSheets.Cells(row, 4)

            myRange.value = stChkNull(oRec.Fields("IDM").Value, 1)

            subReleaseComObject(myRange)
            myRange = Nothing

            myRange = objSheets.Cells(row, 5)

            myRange.value = stChkNull(oRec.Fields("EMPNM").Value, 1)

            subReleaseComObject(myRange)
            myRange = Nothing

            myRange = objSheets.Cells(row, 6)

            myRange.value = stChkNull(oRec.Fields("STATUS").Value, 1)

            subReleaseComObject(myRange)
            myRange = Nothing

            myRange = objSheets.Cells(row, 7)

            myRange.value = stChkNull(oRec.Fields("CARDCATEGORY").Value, 1)

            subReleaseComObject(myRange)
            myRange = Nothing

            myRange = objSheets.Cells(row, 8)

            myRange.value = stChkNull(oRec.Fields("HISTGETTIME").Value, 1)

            subReleaseComObject(myRange)
            myRange = Nothing

            row = row + 1

            oRec.MoveNext()
        Loop
    End Sub

    '一覧で設定された状態の検索条件を取得する
    Public Function stGetSearchCondition_HI(ByVal frm As frmMain, ByVal bflg As Boolean) As String

        ' With bflg True, the IDm and name conditions come from the form when their text is
        ' non-empty. With False, only rows with LATESTFLG = 1 are taken. In both cases a door is
        ' filtered when one is selected. Each condition ends in "AND ", and the last one is
        ' trimmed below.
        Dim strSQL As String
        Dim strWhere As String = "WHERE "

        strSQL = "SELECT HI.DOORNO,D.NOTES,FORMAT(HI.HISTTIME,'YYYY/MM/DD HH:MM:SS') AS HISTTIME,HI.IDM,HI.STATUS,FORMAT(HI.HISTGETTIME,'YYYY/MM/DD HH:MM:SS') AS HISTGETTIME,HI.EMPNM,HI.CARDCATEGORY " & _
                    "FROM OPENHISTWORK AS HI LEFT JOIN DOORS AS D " & _
                    "ON HI.DOORNO = D.DOORNO "

        With frm

            '各種検索条件
            If bflg = True Then

                ' An empty text box adds no condition, so a blank IDm field matches every IDm.
                If Len(.txtIdm_HI.Text) > 0 Then
                    strWhere = strWhere & stMakeLikeCondition("HI.IDM", .txtIdm_HI.Text, .rbtnIdm0_HI)
                End If

                If Len(.cmbUserName_HI.Text) > 0 Then
                    strWhere = strWhere & stMakeLikeCondition("HI.EMPNM", .cmbUserName_HI.Text, .rbtnUserName0_HI)
                End If

            Else
                strWhere = strWhere & "HI.LATESTFLG = 1 AND "
            End If

            If .cmbDoorNo_HI.SelectedIndex > 0 Then
                ' Passes the combo's ItemData (the door number), not its display text, and sets
                ' pattern 1 so that stMakeLikeCondition formats it differently from the text
                ' fields.
                strWhere = strWhere & stMakeLikeCondition("D.DOORNO", CStr(VB6.GetItemData(.cmbDoorNo_HI, .cmbDoorNo_HI.SelectedIndex)), .rbtnDoorNo0_HI, 1)
            End If


        End With

        If strWhere <> "WHERE " Then

            ' Cuts the trailing "AND " (4 characters): "WHERE HI.LATESTFLG = 1 AND " becomes
            ' "WHERE HI.LATESTFLG = 1 ". The space kept at the end separates it from ORDER BY.
            ' When no condition was added, no WHERE clause is emitted.
            strWhere = Left(strWhere, Len(strWhere) - 4)
            strSQL = strSQL & strWhere

        End If

        ' This relies on the SELECT text, or the trimmed WHERE text, already ending in a space
        ' before "ORDER BY".
        Return strSQL & "ORDER BY D.DOORNO,HI.HISTTIME,HI.IDM"

    End Function


    ''' <summary>
    ''' Returns one condition ending in " AND " for stGetSearchCondition_HI to chain. The result is
    ''' empty only if neither Case matches, which cannot happen for a Boolean.
    ''' </summary>
    Private Function stMakeLikeCondition(ByRef stColmun As String _
                                         , ByRef stTxt As String _
                                         , ByRef oRbtn As System.Windows.Forms.RadioButton _
                                         , Optional ByVal pattern As Integer = 0 _
                                                    ) As String
        Dim bChecked As Boolean = True
        Dim stColValue As String = ""

        If pattern = 0 Then

            ' bChecked is always True, so Case bChecked matches a checked button. Checked means an exact
            ' match; unchecked means a partial LIKE match with the Access "*" wildcard.
            Select Case oRbtn.Checked
                Case False
                    stColValue = stColmun & " LIKE " & stSqlStrChk("*" & stTxt & "*", 1) & " AND "

                Case bChecked
                    stColValue = stColmun & "=" & stSqlStrChk(stTxt, 1) & " AND "
            End Select
        Else
            ' For pattern 1, the LIKE text is inserted without stSqlStrChk inside literal quotes,
            ' and the exact match uses stSqlStrChk with 0 instead of 1.
            Select Case oRbtn.Checked
                Case False
                    stColValue = stColmun & " LIKE '*" & stTxt & "*' AND "

                Case bChecked
                    stColValue = stColmun & "=" & stSqlStrChk(stTxt, 0) & " AND "
            End Select
        End If

        Return stColValue
    End Function

    Public Sub subGetHistFromLockerButtonClick(ByRef frm As frmMain)
        Dim doortype As Short = 0

        If bInputCheck_HI(frm) = True Then
            If MsgBoxResult.Ok = MsgBox("扉番号:　　　　　　[" & frm.cmbDoorNo_HI.Text & "]" & vbCrLf _
                                         & "に通信カードをかざし、「ＯＫ」ボタンを押してください。" _
                                         , MsgBoxStyle.Question + MsgBoxStyle.OkCancel, My.Application.Info.Title) Then

                '読込み処理
                If bExecOpenHistory(frm, False, doortype) = False Then
                    Exit Sub
                End If


                '一覧表示更新
                Dim doorNo As Short = CShort(VB6.GetItemData(frm.cmbDoorNo_HI, frm.cmbDoorNo_HI.SelectedIndex))

                ' The refresh passes False, the same as the card path above. Both read buttons
                ' share everything except the bflg given to bExecOpenHistory.
                Call subGetOpenHistoryList(doorNo, doortype)
                Call subGetOpenHistList(frm, False)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes the card history as text to csvpath and returns True even when the card holds no
    ''' history; in that case no file is created. Any failed block read jumps to READ_FAIL, which
    ''' deletes the partial file and returns False.
    ''' </summary>
    Private Function bReadFelica(ByVal inipath As String, ByVal csvpath As String) As Boolean
        Dim FNum As Short
        Dim i, n As Integer
        Dim stAry(16) As String
        Dim stHex, stCardDt, Recdate, stIDm As String
        Dim stIDType As Short
        Dim stOut As String
        Dim felica As New Felica_Nfc_Read.felica_nfc_support()

        bReadFelica = False

        ' When init fails, the function returns False after the message, without calling term.
        If felica.init() = False Then
            MessageBox.Show("PaSoRi制御でエラーが発生しました。以下のことを確認してください。" & vbCrLf & _
                            "　・適切なPaSoRiが接続されていること" & vbCrLf & _
                            "　・ドライバが正常にインストールされていること")
            Exit Function
        End If

        Dim ret As Boolean = False
        ' A failed poll reaches READ_FAIL before any file is opened.
        ret = felica.polling_For_ReadFelica()
        If ret = False Then
            GoTo READ_FAIL
        End If

        Dim rdata() As Byte = Nothing
        Dim rcount(1) As UInt16
        rcount(0) = 0
        Dim len As Integer
        Dim datastring As String = ""
        Dim IdLen As String = ""
        Dim CardDt As String = ""

        ' rcount(0) is set to 0 for this first read, to 1 for the next, then 3 and upwards for the
        ' records. Each read result is split into two-digit hex strings, one per byte.
        If felica.NfcF_Read_For_ReadFelica(rdata, rcount, 1) = True Then
            datastring = BitConverter.ToString(rdata)
            stAry = Split(datastring, "-")
            ' Bytes 3 and 2 both "00" skip all output, so bExecOpenHistory's file check reports
            ' the missing log.
            If stAry(3) & stAry(2) <> "0000" Then
                FNum = FreeFile()
                FileOpen(FNum, csvpath, OpenMode.Output)

                Recdate = getDateFromCard(stAry, 0)
                ' Multi-byte values are read with the higher byte first: stAry(1)="00" and
                ' stAry(0)="05" give "0005", which is 5 records. stAry(11) gives IdLen and
                ' stAry(10) gives the card type used below.
                len = Convert.ToInt32(stAry(1) & stAry(0), 16)
                IdLen = Convert.ToInt32(stAry(11), 16).ToString()
                CardDt = Convert.ToInt32(stAry(10), 16).ToString()

                ' Header line, with byte pairs reversed into big-endian hex. For example, bytes 2
                ' and 3 of "34" and "12" print as "0x1234". The line ends with the date fields
                ' that getDateFromCard decodes from bytes 12 to 15.
                PrintLine(FNum, " " & len & ",0x" & stAry(3) & stAry(2) & ",0x" & stAry(5) & stAry(4) & ",0x" & stAry(10) & "," & IdLen & "," & Recdate)

                ' The second read is turned into text by converting each byte's hex form with
                ' stAscToChr, then trimmed.
                rcount(0) = 1
                datastring = ""
                If felica.NfcF_Read_For_ReadFelica(rdata, rcount, 1) = True Then
                    For i = 0 To rdata.Length - 1
                        stHex = rdata(i).ToString("X2")
                        datastring &= stAscToChr(stHex)
                    Next
                Else
                    GoTo READ_FAIL
                End If

                PrintLine(FNum, Trim(datastring))
                PrintLine(FNum, "----------------")

                ' CardDt is a decimal string matched against numbers under Option Strict Off.
                ' Values 0 and 2 give one block per record, values 1 and 3 give two. Any other
                ' value leaves stIDType at its initial 0.
                Select Case CardDt
                    Case 0, 2
                        stIDType = 0
                    Case 1, 3
                        stIDType = 1
                End Select

                Recdate = ""
                ' In single-block mode, record i is read from rcount(0) = 3 + i, so 5 records use
                ' values 3 to 7.
                If stIDType = 0 Then
                    For i = 0 To len - 1
                        rcount(0) = 3 + i
                        If felica.NfcF_Read_For_ReadFelica(rdata, rcount, 1) = True Then
                            datastring = BitConverter.ToString(rdata)
                            stAry = Split(datastring, "-")

                            Recdate = getDateFromCard(stAry, 1)
                            If stIDType = 0 Then
                                ' getIDm ignores IdLen and always takes bytes 8 to 15 of the
                                ' record block.
                                stIDm = getIDm(stAry, IdLen)
                            ElseIf stIDType = 2 Then
                                stIDm = getUID(stAry, IdLen)
                            End If
                            ' Each line is the date fields (ending in a comma), bytes 5 and 4 as
                            ' hex, byte 6 as hex, byte 7 in decimal, then ",0x" and the ID.
                            PrintLine(FNum, Recdate & "0x" & stAry(5) & stAry(4) & ",0x" & stAry(6) & "," & Convert.ToInt32(stAry(7), 16) & stIDm)
                        Else
                            GoTo READ_FAIL
                        End If
                    Next
                Else
                    ' In two-block mode, i advances twice per record, so record n uses rcount(0) =
                    ' 3 + 2n for the date block and 4 + 2n for the ID block. For 5 records that is
                    ' 3 to 12.
                    i = 0
                    For n = 0 To len - 1
                        stOut = ""
                        rcount(0) = 3 + i
                        If felica.NfcF_Read_For_ReadFelica(rdata, rcount, 1) = True Then
                            datastring = BitConverter.ToString(rdata)
                            stAry = Split(datastring, "-")
                            Recdate = getDateFromCard(stAry, 1)
                            stCardDt = Recdate & "0x" & stAry(5) & stAry(4) & ",0x" & stAry(6) & "," & Convert.ToInt32(stAry(7), 16)
                            stOut = stCardDt
                        Else
                            GoTo READ_FAIL
                        End If

                        i = i + 1
                        rcount(0) = 3 + i
                        If felica.NfcF_Read_For_ReadFelica(rdata, rcount, 1) = True Then
                            datastring = BitConverter.ToString(rdata)
                            stAry = Split(datastring, "-")
                            ' getID joins the first IdLen bytes of the second block. With IdLen
                            ' "4" and bytes 01, 02, 03, 04, it returns ",0x01020304".
                            stIDm = getID(stAry, IdLen)
                        Else
                            GoTo READ_FAIL
                        End If
                        PrintLine(FNum, stOut & stIDm)
                        i = i + 1
                    Next
                End If

                FileClose(FNum)
            End If
        End If

        ' The success path releases the reader after closing the file. A card with no history
        ' reaches here with no file opened.
        felica.term()
        felica = Nothing
        bReadFelica = True
        Exit Function

' Clears any partial CSV so that bExecOpenHistory's caller never sees half a history, then
' releases the reader. The result stays at the False set on entry.
READ_FAIL:
        FileClose(FNum)
        If IO.File.Exists(csvpath) = True Then
            Kill(csvpath)
        End If
        felica.term()
        felica = Nothing

    End Function

    ''' <summary>
    ''' Joins four bytes into 32 bits, with the highest-indexed byte first. pattern 0 uses bytes 15
    ''' to 12 (the header block), and pattern 1 uses bytes 3 to 0 (a record block). convert16To2
    ''' pads each byte to 8 bits, for example "0A" becomes "00001010", so the bit offsets below
    ''' always line up.
    ''' </summary>
    Private Function getDateFromCard(ByVal stAry() As String, ByVal pattern As Short) As String
        Dim recData As String
        Dim recDate As String

        getDateFromCard = ""
        recData = ""

        Select Case pattern
            Case 0
                recData = convert16To2(stAry(15))
                recData &= convert16To2(stAry(14))
                recData &= convert16To2(stAry(13))
                recData &= convert16To2(stAry(12))
            Case 1
                recData = convert16To2(stAry(3))
                recData &= convert16To2(stAry(2))
                recData &= convert16To2(stAry(1))
                recData &= convert16To2(stAry(0))
        End Select

        '1桁目～7桁目を10進数に変換 
        recDate = "20" & Convert.ToInt32((recData.Substring(0, 7)), 2) & ","
        '8桁目から4桁分を10進数に変換 
        recDate &= Convert.ToInt32(recData.Substring(7, 4), 2) & ","
        ' The remaining fields are cut at bit widths 5, 5 and 6, and each value is followed by a
        ' comma.
        recDate &= Convert.ToInt32(recData.Substring(11, 5), 2) & ","
        recDate &= Convert.ToInt32(recData.Substring(16, 5), 2) & ","
        recDate &= Convert.ToInt32(recData.Substring(21, 6), 2) & ","
        ' The last 5 bits get a "0" appended, which doubles them: bits 01111 (15) become 011110,
        ' which is 30. So this field only holds even values.
        recDate &= Convert.ToInt32(recData.Substring(27, 5) & "0", 2) & ","
        getDateFromCard = recDate

    End Function

    '16進数表記を2進数表記に変換 
    Private Function convert16To2(ByVal stHex As String) As String
        '16進数文字列を4バイト整数(Int32)に変換 
        '2進数に変換し文字列を返す
        convert16To2 = Convert.ToString(Convert.ToInt32(stHex, 16), 2).PadLeft(8, "0"c)
    End Function

    ''' <summary>
    ''' len is accepted but unused, and the ID is always 16 hex digits taken from offset 8.
    ''' </summary>
    Private Function getIDm(ByVal stAry() As String, ByVal len As String) As String
        Dim stIDm As String = String.Join("", stAry, 8, 8)

        getIDm = ",0x" & stIDm
    End Function

    ''' <summary>
    ''' len is the decimal byte count from header byte 11, and CInt converts it back for
    ''' String.Join.
    ''' </summary>
    Private Function getID(ByVal stAry() As String, ByVal len As String) As String
        Dim stID As String = String.Join("", stAry, 0, CInt(len))

        getID = ",0x" & stID
    End Function

    ''' <summary>
    ''' Takes exactly 4 bytes from offset 8 whatever len holds, so it yields 8 hex digits.
    ''' </summary>
    Private Function getUID(ByVal stAry() As String, ByVal len As String) As String
        Dim stID As String = String.Join("", stAry, 8, 4)

        getUID = ",0x" & stID
    End Function
End Module
