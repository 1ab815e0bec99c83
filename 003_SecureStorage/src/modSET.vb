Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module modSET

    '****************************************************************************************************
    '関数　　：Function subInit_Set()
    '機能　　：初期表示
    '
    '引数　　：frm　-- メイン画面
    '戻り値　：なし
    '****************************************************************************************************
    Public Sub subInit_Set(ByRef frm As frmMain)
        Dim iValue As Integer
        Dim dbCert As DAO.Database
        Dim rsCert As DAO.Recordset
        Dim strsql As String
        Dim TblC As DataTable
        Dim iRow As Integer
        With frm

            ' DataTableの新規作成
            TblC = New DataTable("Certificate")
            'フィールドの新規作成
            TblC.Columns.Add("Display", GetType(String))
            ' The integer Value column carries the 0/1 code that the load loop writes into grid
            ' column 5, while Display supplies the text shown in the combo column.
            TblC.Columns.Add("Value", GetType(Integer))
            'レコードの追加
            TblC.Rows.Add(New Object() {"管理者", 0})
            TblC.Rows.Add(New Object() {"一般利用者", 1})
            'コンボボックスにDataTableを設定
            .SET_Column6.DataSource = TblC
            'コンボボックスの値メンバーを設定
            .SET_Column6.ValueMember = "Value"
            '表示メンバーを設定
            .SET_Column6.DisplayMember = "Display"
            ' Called only after the combo column has its data source, value member and display
            ' member set, so the grid receives an already bound column.
            Call subSetComboCellMember(.dgv_SET)


            ' The setting comes from SecureStorage.ini in the application folder with "0" as
            ' default; CShort raises a conversion error on non-numeric text, and there is no error
            ' handler in this routine. Only 0 and 1 tick a radio button; any other number leaves
            ' both buttons as they were.
            iValue = CShort(stGetIni("SYSTEMINFO", "DoLogin", tSysInfo.AppPath & "SecureStorage.ini", "0"))
            Select Case iValue
                Case 0
                    .rbtnDoLogin0_Set.Checked = True
                Case 1
                    .rbtnDoLogin1_Set.Checked = True
            End Select

            ' An absent key yields the default folder text, which keeps its trailing backslash.
            .txtDefaultLogDir_Set.Text = stGetIni("SYSTEMINFO", "DefaultLogDir", tSysInfo.AppPath & "SecureStorage.ini", "C:\SecureLog\")

            ' The combo must be filled before SelectedIndex is set, because the stored DataType is
            ' used directly as a list position; it must lie between 0 and 4 to match the five
            ' items.
            Call subSetCmb_DataType(.cmbDataType_Set)
            iValue = CShort(stGetIni("SYSTEMINFO", "DataType", tSysInfo.AppPath & "SecureStorage.ini", "0"))
            frm.cmbDataType_Set.SelectedIndex = iValue


            ' Same pattern as DoLogin: 0 or 1 selects a button, other values select none.
            iValue = CShort(stGetIni("SYSTEMINFO", "SSFCFlg", tSysInfo.AppPath & "SecureStorage.ini", "0"))
            Select Case iValue
                Case 0
                    .rbtnSsfcFlg0_Set.Checked = True
                Case 1
                    .rbtnSsfcFlg1_Set.Checked = True
            End Select

            'データベースを開く
            dbCert = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "\SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")

            ' Reads every account; the grid columns filled below are 1 USERID, 2 and 3 password, 4
            ' user name, 5 authority.
            strsql = "SELECT USERID,PASSWD,AUTH,USERNM FROM CERTIFICATE"
            rsCert = dbCert.OpenRecordset(strsql, DAO.RecordsetTypeEnum.dbOpenDynaset)

            ' Writing at iRow while RowCount grows by one per record keeps record n in grid row n
            ' only if the grid starts with no rows.
            iRow = 0
            Do While Not rsCert.EOF
                .dgv_SET.RowCount = .dgv_SET.RowCount + 1
                ' The user ID is locked once loaded because bUpdate_SET and bDelete_SET find the
                ' stored row by this value.
                .dgv_SET(1, iRow).Value = rsCert.Fields("USERID").Value
                .dgv_SET(1, iRow).ReadOnly = True
                .dgv_SET(2, iRow).Value = rsCert.Fields("PASSWD").Value
                ' The stored password goes into the confirmation column too, so an unedited row
                ' passes the equality test in bInputCheck_SET.
                .dgv_SET(3, iRow).Value = rsCert.Fields("PASSWD").Value
                ' USERNM is passed through stChkNull with mode 1 before it reaches the cell.
                .dgv_SET(4, iRow).Value = stChkNull(rsCert.Fields("USERNM").Value, 1)
                ' Any nonzero AUTH becomes 1, so the cell only ever holds a value the combo column
                ' lists.
                If rsCert.Fields("AUTH").Value = 0 Then
                    .dgv_SET(5, iRow).Value = 0
                Else
                    .dgv_SET(5, iRow).Value = 1
                End If
                iRow = iRow + 1
                rsCert.MoveNext()
            Loop
            ' One empty row is appended after the records for entering a new user, with authority
            ' preset to 0, the first combo entry.
            .dgv_SET.RowCount = .dgv_SET.RowCount + 1
            .dgv_SET(5, .dgv_SET.RowCount - 1).Value = 0

            Dim strColor As String
            ' Two log patterns are read, from sections LOGPTN01 and LOGPTN02, built by formatting
            ' the counter as two digits.
            For iRow = 1 To 2
                strColor = ""
                .dgvColor_Set.RowCount = .dgvColor_Set.RowCount + 1
                .dgvColor_Set(0, iRow - 1).Value = stGetIni("LOGPTN" & VB6.Format(iRow, "00"), "STime", tSysInfo.AppPath & "SecureStorage.ini", "00:00")
                .dgvColor_Set(1, iRow - 1).Value = stGetIni("LOGPTN" & VB6.Format(iRow, "00"), "ETime", tSysInfo.AppPath & "SecureStorage.ini", "00:00")
                ' The colour cell shows the pattern colour parsed by ColorTranslator.FromHtml from
                ' tSysInfo.LogPtn.
                .dgvColor_Set(2, iRow - 1).Style.BackColor = System.Drawing.ColorTranslator.FromHtml(tSysInfo.LogPtn(iRow - 1).Color)

                strColor = tSysInfo.LogPtn(iRow - 1).Color
                ' Takes characters 2–7 as three two-character pairs and reverses their order after
                ' "&H": characters "112233" there give "&H332211". The colour string must be at
                ' least 8 characters long or Substring throws.
                .dgvColor_Set(4, iRow - 1).Value = "&H" & strColor.Substring(6, 2) & strColor.Substring(4, 2) & strColor.Substring(2, 2)

            Next
        End With

        'クローズ
        rsCert.Close()
        ' Recordset and database are closed only here, after the grid filling has finished.
        rsCert = Nothing
        dbCert.Close()
        dbCert = Nothing
    End Sub

    '****************************************************************************************************
    '関数　　：Function bDelete_SET()
    '機能　　：削除処理(認証テーブルの削除)

    '全体　　：処理概要
    '         認証テーブルの削除
    '引数　　：userId -- ユーザーID
    '戻り値　：True  -- OK 
    '          False -- NG 
    '****************************************************************************************************
    Public Function bDelete_SET(userId As String) As Boolean

        '戻り値初期化
        bDelete_SET = False

        '関数内で発生するエラーを横取りする
        Dim bTransFlg As Boolean = False
        ' Any runtime error from here on jumps to the handler, which logs it and returns False.
        On Error GoTo bDelete_SET_Err


        Dim cnOrg As DAO.Workspace
        Dim dbOrn As DAO.Database
        Dim strSql As String

        ' The default workspace owns the transaction, so BeginTrans, CommitTrans and Rollback are
        ' all called on it rather than on the database.
        cnOrg = DAODBEngine_definst.Workspaces(0)
        dbOrn = cnOrg.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")

        cnOrg.BeginTrans()
        ' Set right after BeginTrans so the handler rolls back only when a transaction was
        ' actually opened.
        bTransFlg = True

        '認証テーブルの削除
        strSql = "DELETE FROM CERTIFICATE WHERE USERID = " & stSqlStrChk(userId, 1)
        ' dbFailOnError makes a failed delete raise an error, which sends control to the handler
        ' instead of continuing to the commit.
        dbOrn.Execute(strSql, DAO.RecordsetOptionEnum.dbFailOnError)

        cnOrg.CommitTrans()

        dbOrn.Close() : dbOrn = Nothing
        cnOrg.Close() : cnOrg = Nothing

        '戻り(正常終了)
        bDelete_SET = True
        ' Leaves before the handler label so the success path does not log an error or overwrite
        ' the True result.
        Exit Function

bDelete_SET_Err:
        ' Error messages use level 1, as in bUpdate_SET; success messages there use level 0.
        subOutputLog("認証テーブル削除エラー。" & vbCrLf & _
                     "                   " & vbTab & _
                     "ErrNo=" & Err.Number & ":" & Err.Description, 1)
        ' dbOrn is Nothing when OpenDatabase itself failed, so it is closed only if it was opened.
        If IsNothing(dbOrn) = False Then
            dbOrn.Close() : dbOrn = Nothing
        End If
        If IsNothing(cnOrg) = False Then
            If bTransFlg = True Then cnOrg.Rollback()
            cnOrg.Close() : cnOrg = Nothing
        End If

        '戻り(異常終了)
        bDelete_SET = False

    End Function

    '****************************************************************************************************
    '関数　　：Function bInputCheck_SET
    '機能　　：入力チェック
    '
    '引数　　：frm　-- メイン画面
    '戻り値　：True  -- OK 
    '          False -- NG 
    '****************************************************************************************************
    Public Function bInputCheck_SET(ByRef frm As frmMain) As Boolean
        Dim iRow As Integer
        Dim iRowc As Integer
        bInputCheck_SET = False
        With frm
            ' Column 6 holds the row state: "I" for a new row, "U" for an edited one; all other
            ' rows are skipped. The first failing row shows a message and returns False.
            For iRow = 0 To .dgv_SET.RowCount - 1
                If .dgv_SET(6, iRow).Value = "I" Or .dgv_SET(6, iRow).Value = "U" Then
                    If Len(.dgv_SET(1, iRow).Value) = 0 Then
                        MsgBox(iRow + 1 & "行目：ユーザーIDを入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                        Exit Function
                    End If
                    ' A new row always needs a password; an edited row is checked only when its
                    ' password cell is non-blank, because bUpdate_SET keeps the stored password
                    ' when that cell is blank. When checked, the confirmation must be present and
                    ' equal.
                    If .dgv_SET(6, iRow).Value = "I" Or (.dgv_SET(6, iRow).Value = "U" And .dgv_SET(2, iRow).Value <> "") Then
                        If Len(.dgv_SET(2, iRow).Value) = 0 Then
                            MsgBox(iRow + 1 & "行目：パスワードを入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                            Exit Function
                        End If
                        If Len(.dgv_SET(3, iRow).Value) = 0 Then
                            MsgBox(iRow + 1 & "行目：確認用パスワードを入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                            Exit Function
                        End If
                        If .dgv_SET(2, iRow).Value <> .dgv_SET(3, iRow).Value Then
                            MsgBox(iRow + 1 & "行目：パスワードと確認用パスワードの入力内容が一致しません。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                            Exit Function
                        End If

                    End If
                    If Len(.dgv_SET(4, iRow).Value) > 0 Then
                        ' The name limit is 20 as measured by gfLenBB, not by character count.
                        If gfLenBB(.dgv_SET(4, iRow).Value) > 20 Then
                            MsgBox(iRow + 1 & "行目：利用者名は20バイト以内で入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                            Exit Function
                        End If
                    End If

                    ' Duplicates are searched only for new rows, against every other grid row;
                    ' existing IDs are read-only and cannot be changed into duplicates.
                    If .dgv_SET(6, iRow).Value = "I" Then
                        For iRowc = 0 To .dgv_SET.RowCount - 1
                            If iRow <> iRowc Then
                                If .dgv_SET(1, iRow).Value = .dgv_SET(1, iRowc).Value Then
                                    MsgBox(iRow + 1 & "行目：ユーザーIDが重複しています。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                                    Exit Function

                                End If
                            End If
                        Next
                    End If

                End If
            Next

        End With
        ' Reached only when every flagged row has passed all checks.
        bInputCheck_SET = True
    End Function


    Public Function bInputCheck_C_SET(ByVal frm As frmMain) As Boolean
        Dim iRow As Integer
        bInputCheck_C_SET = False
        With frm
            ' Exactly two rows are checked, matching the two LOGPTN sections loaded in
            ' subInit_Set.
            For iRow = 0 To 1
                If Len(frm.dgvColor_Set(0, iRow).Value) <= 0 Then
                    MsgBox(iRow + 1 & "行目：開始時刻を入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Exit Function
                End If
                If Len(frm.dgvColor_Set(1, iRow).Value) <= 0 Then
                    MsgBox(iRow + 1 & "行目：終了時刻を入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Exit Function
                End If
                ' The time is prefixed with a fixed date and tested with IsDate, so "08:30" passes
                ' and "25:00" fails; start and end are not compared with each other.
                If Not IsDate("2012/01/01 " & frm.dgvColor_Set(0, iRow).Value) Then
                    MsgBox(iRow + 1 & "行目：開始時刻が不正です。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Exit Function
                End If
                If Not IsDate("2012/01/01 " & frm.dgvColor_Set(1, iRow).Value) Then
                    MsgBox(iRow + 1 & "行目：終了時刻が不正です。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Exit Function
                End If

            Next
        End With
        bInputCheck_C_SET = True

    End Function
    '****************************************************************************************************
    '関数　　：Function bUpdate_SET()
    '機能　　：更新処理
    '
    '引数　　：frm　-- メイン画面
    '戻り値　：True  -- OK 
    '          False -- NG 
    '****************************************************************************************************
    Public Function bUpdate_SET(ByRef frm As frmMain) As Boolean
        Dim strSql As String
        Dim cnOrg As DAO.Workspace
        Dim dbOrn As DAO.Database
        Dim iRow As Integer
        Dim iid As Integer


        '戻り値初期化
        bUpdate_SET = False

        '関数内で発生するエラーを横取りする
        Dim bTransFlg As Boolean = False
        On Error GoTo bUpdate_SET_Err

        '-------------------------------------------
        'データベースのオープン
        '-------------------------------------------
        cnOrg = DAODBEngine_definst.Workspaces(0)
        dbOrn = cnOrg.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")

        '-------------------------------------------
        'トランザクション開始
        '-------------------------------------------
        cnOrg.BeginTrans()
        bTransFlg = True


        '-------------------------------------------
        'テーブル作成(認証テーブル)
        '-------------------------------------------
        With frm
            ' All inserts and updates run inside one transaction, so a failure on any row undoes
            ' every row written in this call.
            For iRow = 0 To .dgv_SET.RowCount - 1
                If .dgv_SET(6, iRow).Value = "I" Then
                    ' All four values, including the numeric authority code, are passed through
                    ' stSqlStrChk with mode 1.
                    strSql = "INSERT INTO CERTIFICATE(" & _
                             "USERID," & _
                             "PASSWD," & _
                             "AUTH," & _
                             "USERNM" & _
                             ") VALUES (" & _
                             stSqlStrChk(.dgv_SET(1, iRow).Value, 1) & "," & _
                             stSqlStrChk(.dgv_SET(2, iRow).Value, 1) & "," & _
                             stSqlStrChk(.dgv_SET(5, iRow).Value, 1) & "," & _
                             stSqlStrChk(.dgv_SET(4, iRow).Value, 1) & ")"
                    dbOrn.Execute(strSql, DAO.RecordsetOptionEnum.dbFailOnError)
                    ' A newly inserted row is locked the same way as rows loaded from the table.
                    .dgv_SET(1, iRow).ReadOnly = True
                ElseIf .dgv_SET(6, iRow).Value = "U" Then
                    ' The password is added to the SET list only when non-blank; a blank cell
                    ' leaves the stored password unchanged.
                    strSql = "UPDATE CERTIFICATE SET " & _
                             "USERNM = " & stSqlStrChk(.dgv_SET(4, iRow).Value, 1) & "," & _
                             "AUTH = " & stSqlStrChk(.dgv_SET(5, iRow).Value, 1)
                    If .dgv_SET(2, iRow).Value <> "" Then
                        strSql = strSql & _
                                 ",PASSWD = " & stSqlStrChk(.dgv_SET(2, iRow).Value, 1)
                    End If
                    strSql = strSql & _
                             " WHERE USERID = " & stSqlStrChk(.dgv_SET(1, iRow).Value, 1)
                    dbOrn.Execute(strSql, DAO.RecordsetOptionEnum.dbFailOnError)
                End If
            Next
        End With

        '-------------------------------------------
        'トランザクション完了
        '-------------------------------------------
        cnOrg.CommitTrans()
        ' Cleared after the commit so an error in the later steps does not call Rollback on a
        ' finished transaction.
        bTransFlg = False

        '-------------------------------------------
        'ログファイル出力
        '-------------------------------------------
        With frm
            ' Logging and clearing the "I"/"U" flags happen only after the commit, so after a
            ' failure the rows keep their flags and are written again on the next save.
            For iid = 0 To .dgv_SET.RowCount - 1
                If .dgv_SET(6, iid).Value = "I" Then
                    subOutputLog("ユーザーID：" & .dgv_SET(1, iid).Value & "を登録しました。", 0)
                    .dgv_SET(6, iid).Value = ""
                ElseIf .dgv_SET(6, iid).Value = "U" Then
                    subOutputLog("ユーザーID：" & .dgv_SET(1, iid).Value & "を修正しました。", 0)
                    .dgv_SET(6, iid).Value = ""
                End If
            Next
        End With
        '-------------------------------------------
        'データベースクローズ
        '-------------------------------------------
        dbOrn.Close() : dbOrn = Nothing
        cnOrg.Close() : cnOrg = Nothing

        '戻り(正常終了)
        bUpdate_SET = True
        Exit Function

        '-------------------------------------------
        'エラー処理
        '-------------------------------------------
bUpdate_SET_Err:
        ' The same cleanup as in bDelete_SET: close what was opened, roll back only while the
        ' transaction flag is set.
        If IsNothing(dbOrn) = False Then
            dbOrn.Close() : dbOrn = Nothing
        End If
        If IsNothing(cnOrg) = False Then
            If bTransFlg = True Then cnOrg.Rollback()
            cnOrg.Close() : cnOrg = Nothing
        End If

        'ログファイル出力
        subOutputLog("認証テーブル登録エラー。" & vbCrLf & _
                     "                   " & vbTab & _
                     "ErrNo=" & Err.Number & ":" & Err.Description, 1)

        '戻り(異常終了)
        bUpdate_SET = False

    End Function
    ''' <summary>
    ''' Each item's value "0" to "4" equals its position, so a list index can be stored and restored
    ''' as the DataType code; the Clear call keeps repeated calls from adding duplicate items.
    ''' </summary>
    Public Sub subSetCmb_DataType(ByRef cmb As System.Windows.Forms.ComboBox)

        cmb.Items.Clear()
        cmb.Items.Add(New VB6.ListBoxItem("Felica IDm運用", "0"))
        cmb.Items.Add(New VB6.ListBoxItem("Felica ID運用", "1"))
        cmb.Items.Add(New VB6.ListBoxItem("Mifare UID運用", "2"))
        cmb.Items.Add(New VB6.ListBoxItem("Mifare ID運用", "3"))
        cmb.Items.Add(New VB6.ListBoxItem("TypeB ID運用", "4"))

    End Sub
End Module
