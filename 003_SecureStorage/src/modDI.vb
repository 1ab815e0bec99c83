' Manages the door list in an Access database through DAO. It fills and clears the door tab of the
' main form, builds a search query from the tab's filter controls and shows the matching doors in
' the grid. It also checks and saves grid rows marked as new or changed, deletes a door together
' with its user links, and exports either an Excel sheet or a door-user CSV. Every routine that
' reads or writes the database opens its own connection and closes it before it returns. Grid
' column 11 holds the row status "I" or "U", which the check and save routines read. The first
' line written by subOutputCsv is what subInputCsv reads to decide which DOORUSER rows to replace.
Imports DAO
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module modDI

    ' ログ出力用（subOutputSysLog / subOutputSqlLog）
    Private Const NameSpaceName As String = "SecureStorage."
    ''' <summary>
    ''' Joined with NameSpaceName and a method name to form the log prefix, for example
    ''' "SecureStorage.modDI.bUpdate_DI".
    ''' </summary>
    Private Const ClassName As String = "modDI."
    ''' <summary>
    ''' Mode values for subOutputSysLog. Only 0 is logged as a start; any other value is logged as
    ''' an end.
    ''' </summary>
    Private Const METHOD_START As Short = 0
    Private Const METHOD_END As Short = 1

    ''' <summary>
    ''' メソッドの開始・終了をイベントログ（SecureEvent.log）に出力する
    ''' </summary>
    Private Sub subOutputSysLog(ByVal methodName As String, ByVal iMode As Short)
        ' IIf picks the start suffix only when iMode equals METHOD_START, so METHOD_END or any
        ' other number writes the end suffix. Both cases go through subOutputLog with 0 as its
        ' second argument.
        Call subOutputLog(methodName & IIf(iMode = METHOD_START, " 開始", " 終了"), 0)
    End Sub

    ''' <summary>
    ''' 実行したSQLをイベントログ（SecureEvent.log）に出力する
    ''' </summary>
    Private Sub subOutputSqlLog(ByVal stSql As String)
        ' bUpdate_DI and bDelete_DI call this only after Execute has returned without error, so
        ' the log lists only statements that succeeded.
        Call subOutputLog("SQL：" & stSql, 0)
    End Sub

    ''' <summary>
    ''' 扉情報の初期化を行う
    ''' </summary>
    ''' <param name="frm">フォーム情報</param>
    ''' <remarks></remarks>
    Public Sub subInit_DI(ByVal frm As frmMain)

        ' The four filter combo boxes are filled first and subClear_DI runs last, because setting
        ' SelectedIndex to 0 on an empty ComboBox raises an error.
        With frm
            'コンボボックスの設定（所持者の氏名）
            basCommon.subSetCmb_EmpNm(.cmbUserName_DI)
            'コンボボックスの設定（扉番号）
            basCommon.subSetCmb_DoorNo(.cmbDoorNo_DI)
            'コンボボックスの設定（有効無効フラグ）
            basCommon.subSetCmb_VldFlg(.cmbVldFlg_DI)
            'コンボボックスの設定（認証フラグ）
            basCommon.subSetCmb_CertFlg(.cmbCertFlg_DI)

            'テーブル定義
            Dim dtValid As New DataTable("Valid")
            dtValid.Columns.Add("Display", GetType(String))
            dtValid.Columns.Add("Value", GetType(Integer))
            dtValid.Rows.Add("0:有効", 0)
            For i As Integer = 1 To 9
                dtValid.Rows.Add(i & ":無効", i)
            Next

            ' Door type choices for the grid's combo column. A cell keeps the integer Value (0 or
            ' 1) and shows the Display text. subGetUsersList converts DOORTYPE to Integer before
            ' setting the cell so that the value matches this Integer column.
            Dim dtType As New DataTable("DoorType")
            dtType.Columns.Add("Display", GetType(String))
            dtType.Columns.Add("Value", GetType(Integer))
            dtType.Rows.Add("Cylebex", 0)
            dtType.Rows.Add("CylebexFM", 1)

            'ComboBoxのプロパティ
            .DI_Column4.DataSource = dtType
            .DI_Column4.ValueMember = "Value"
            .DI_Column4.DisplayMember = "Display"
            Call subSetComboCellMember(.dgv_DI)
        End With

        '初期表示を行う
        subClear_DI(frm)

    End Sub
    ''' <summary>
    ''' 扉情報の初期化を行う
    ''' </summary>
    ''' <param name="frm">フォーム情報</param>
    ''' <remarks></remarks>
    Public Sub subClear_DI(ByRef frm As frmMain)

        ' Resets every filter to its default and empties the grid. RowCount is set to 0 before 1
        ' so that all old rows, including the first, are removed and the single remaining row is
        ' blank. isSearch_DI is cleared at the end because the grid no longer holds search
        ' results.
        With frm
            'テキストボックスのクリア
            .txtIdm_DI.Text = ""                                '登録IDm
            ' Index 0 turns off the valid-flag, cert-flag and door-number filters, because
            ' stGetSearchCondition_DI adds those conditions only when the index is above 0. The
            ' name combo is filtered by its Text, not by its index.
            .cmbUserName_DI.SelectedIndex = 0                   '所持者の氏名（コンボボックス）
            .cmbDoorNo_DI.SelectedIndex = 0                     '扉番号（コンボボックス）
            .txtId_DI.Text = ""                                 '登録ID
            .txtUserKanaName_DI.Text = ""                       '氏名カナ
            .cmbVldFlg_DI.SelectedIndex = 0                     '有効無効フラグ
            .txtExpDate_DI.Text = ""                            '有効期限
            .cmbCertFlg_DI.SelectedIndex = 0                    '認証フラグ
            .txtRemark_DI.Text = ""                             '備考

            'ラジオボタンのクリア
            .rbtnIDm0_DI.Checked = True                         '登録IDm
            ' A checked "0" button makes stMakeLikeCondition build an exact "=" match. When the
            ' button is unchecked, it builds a LIKE with wildcards on both sides.
            .rbtnUserName0_DI.Checked = True                    '所持者の氏名（コンボボックス・テキストボックス）
            .rbtnDoorNo0_DI.Checked = True                      '扉番号（コンボボックス）
            .rbtnRemark0_DI.Checked = True                      '備考
            .rbtnUserKanaName0_DI.Checked = True                '氏名カナ
            .rbtnId0_DI.Checked = True                          'ID

            'データグリッドビューのクリア
            .dgv_DI.RowCount = 0
            '1行挿入
            .dgv_DI.RowCount = 1
        End With

        '検索済みフラグクリア
        isSearch_DI = False

    End Sub

    ''' <summary>
    ''' 扉情報の検索を行う
    ''' </summary>
    ''' <param name="frm">フォーム情報</param>
    ''' <remarks></remarks>
    Public Sub subSearch_DI(ByVal frm As frmMain)

        '検索用のSQLを取得
        Dim stSql As String = stGetSearchCondition_DI(frm, 0)

        If Len(stSql) = 0 Then
            Exit Sub
        End If

        'データグリッドビューに情報をセット
        subGetUsersList(frm, stSql)

    End Sub

    ''' <summary>
    ''' 検索条件を文字列で返す
    ''' </summary>
    ''' <param name="frm">フォーム情報</param>
    ''' <param name="bForExcel">Excel出力の場合は0以外を指定</param>
    ''' <returns>検索条件（SQL）</returns>
    ''' <remarks></remarks>
    Private Function stGetSearchCondition_DI(ByVal frm As frmMain, ByVal bForExcel As Integer) As String

        ' Both queries join DOORS to DOORUSER and USERS twice. The filters test U, reached through
        ' DU, while the returned columns come from U2, reached through DU2. A door is kept when
        ' any of its users matches, and then every user linked to that door is listed, not only
        ' the matching ones. DISTINCT removes the repeats produced by pairing DU with DU2 and by
        ' the history join. With no filter, the LEFT JOINs keep doors that have no users, and
        ' their user columns come back Null.
        Dim stSql As String

        If bForExcel = 0 Then

            ' Grid query: one row per door and linked user. HISTGETTIME is reduced by MAX over all
            ' OPENHISTWORK rows of the door, which is why a GROUP BY listing every other selected
            ' column is appended further down.
            stSql = "SELECT DISTINCT D.DOORNO,D.DOORTYPE,U2.IDM,U2.EMPCD,U2.ENCRYPTID,D.BOARDNO,D.SERIALNO,D.LOTNO,MAX(HI.HISTGETTIME) AS HISTGETTIME,D.NOTES,U2.USERSID,D.COMPANYCODE " &
                    "FROM ((((DOORS AS D LEFT JOIN DOORUSER AS DU ON D.DOORNO=DU.DOORNO) " &
                    " LEFT JOIN DOORUSER AS DU2 ON D.DOORNO=DU2.DOORNO) " &
                    "LEFT JOIN USERS AS U ON DU.USERSID=U.USERSID) " &
                    " LEFT JOIN USERS AS U2 ON DU2.USERSID=U2.USERSID) " &
                    "LEFT JOIN OPENHISTWORK AS HI ON D.DOORNO=HI.DOORNO "

        Else

            ' Export query for a non-zero bForExcel. It adds the user's name, kana, flags, term
            ' and notes, and renames the two NOTES columns to NOTES_DOOR and NOTES_USER so that
            ' subSetValueForExcel can read them separately. It has no aggregate, so no GROUP BY
            ' follows.
            stSql = "SELECT DISTINCT D.DOORNO,D.BOARDNO,D.SERIALNO,D.LOTNO,D.NOTES AS NOTES_DOOR,D.DOORTYPE,D.SYNCTIME,U2.IDM,U2.EMPCD,U2.EMPNM,U2.EMPKN,U2.VALIDFLG,U2.VALIDTERM,U2.CERTFLG,U2.NOTES AS NOTES_USER,U2.USERSID,D.COMPANYCODE " &
                       "FROM ((((DOORS AS D LEFT JOIN DOORUSER AS DU ON D.DOORNO=DU.DOORNO) " &
                       " LEFT JOIN DOORUSER AS DU2 ON D.DOORNO=DU2.DOORNO) " &
                       "LEFT JOIN USERS AS U ON DU.USERSID=U.USERSID) " &
                       " LEFT JOIN USERS AS U2 ON DU2.USERSID=U2.USERSID) " &
                       "LEFT JOIN OPENHISTWORK AS HI ON D.DOORNO=HI.DOORNO "

        End If

        ' Each active filter appends "condition AND " to this string. If none is added, it stays
        ' exactly "WHERE " and is not used.
        Dim stWhere As String = "WHERE "

        With frm
            If Len(.txtIdm_DI.Text) > 0 Then
                stWhere &= stMakeLikeCondition("U.IDM", .txtIdm_DI.Text, .rbtnIDm0_DI, 0)
            End If

            If Len(.txtId_DI.Text) > 0 Then
                stWhere &= stMakeLikeCondition("U.EMPCD", .txtId_DI.Text, .rbtnId0_DI, 0)
            End If

            If Len(.cmbUserName_DI.Text) > 0 Then
                stWhere &= stMakeLikeCondition("U.EMPNM", .cmbUserName_DI.Text, .rbtnUserName0_DI, 0)
            End If

            If Len(.txtUserKanaName_DI.Text) > 0 Then
                stWhere &= stMakeLikeCondition("U.EMPKN", .txtUserKanaName_DI.Text, .rbtnUserKanaName0_DI, 0)
            End If
            ' The selected item's ItemData, not its text, is compared with U.VALIDFLG as a bare
            ' number.
            If .cmbVldFlg_DI.SelectedIndex > 0 Then
                stWhere &= "U.VALIDFLG=" & VB6.GetItemData(.cmbVldFlg_DI, .cmbVldFlg_DI.SelectedIndex) & " AND "
            End If
            If Len(.txtExpDate_DI.Text) > 0 Then
                ' The expiry date is always matched exactly; no radio button applies to it.
                stWhere &= "U.VALIDTERM=" & basCommon.stSqlStrChk(.txtExpDate_DI.Text, 1) & " AND "
            End If
            If .cmbCertFlg_DI.SelectedIndex > 0 Then
                stWhere &= "U.CERTFLG=" & VB6.GetItemData(.cmbCertFlg_DI, .cmbCertFlg_DI.SelectedIndex) & " AND "
            End If

            If Len(.txtRemark_DI.Text) > 0 Then
                stWhere &= stMakeLikeCondition("U.NOTES", .txtRemark_DI.Text, .rbtnRemark0_DI, 0)
            End If
            ' The door number comes from the combo's ItemData and uses pattern 1. An exact match
            ' passes stSqlStrChk mode 0, while a partial match uses mode 1 like the text filters.
            If .cmbDoorNo_DI.SelectedIndex > 0 Then
                stWhere &= stMakeLikeCondition("D.DOORNO", VB6.GetItemData(.cmbDoorNo_DI, .cmbDoorNo_DI.SelectedIndex), .rbtnDoorNo0_DI, 1)
            End If

        End With

        If stWhere <> "WHERE " Then
            ' Cuts the last four characters, "AND ", from the final condition. For example, "WHERE
            ' U.EMPCD=x AND " becomes "WHERE U.EMPCD=x ", and the remaining space separates it
            ' from GROUP BY or ORDER BY.
            stWhere = Left(stWhere, Len(stWhere) - 4)
            stSql &= stWhere
        End If
        If bForExcel = 0 Then
            ' GROUP BY must list every non-aggregated column of the grid SELECT, so a column added
            ' there must be added here too. Ordering by door and then user keeps all records of a
            ' door consecutive, which subGetUsersList relies on when it merges them into one grid
            ' row.
            stSql &= "GROUP BY D.DOORNO,D.DOORTYPE,U2.IDM,U2.EMPCD,U2.ENCRYPTID,D.BOARDNO,D.SERIALNO,D.LOTNO,D.NOTES,U2.USERSID,D.COMPANYCODE " &
                     "ORDER BY D.DOORNO,U2.USERSID"
        Else
            ' Export rows use the same order, so each door's users land on consecutive sheet rows.
            stSql &= "ORDER BY D.DOORNO,U2.USERSID"
        End If

        stGetSearchCondition_DI = stSql

    End Function

    ''' <summary>
    ''' LIKE文の条件文字列を作成
    ''' </summary>
    ''' <param name="stColmun">比較対象のカラム</param>
    ''' <param name="stTxt">検索対象の文字列</param>
    ''' <param name="oRbtn">ラジオボタンコントローラー</param>
    ''' <param name="pattern">0:Like用、1:等号用</param>
    ''' <returns>LIKE文の条件文字列</returns>
    ''' <remarks></remarks>
    Private Function stMakeLikeCondition(ByRef stColmun As String, ByRef stTxt As String, ByRef oRbtn As RadioButton, pattern As Integer) As String

        ' bForBrank is always True and serves only as the second Case value, so each Select acts
        ' as a plain if-else on oRbtn.Checked.
        Dim bForBrank As Boolean = True
        stMakeLikeCondition = ""

        ' The text filters use pattern 0, and only the door number uses 1. The two branches differ
        ' only in the mode given to stSqlStrChk for the exact match.
        If pattern = 0 Then
            Select Case oRbtn.Checked
                Case False
                    ' With the button unchecked, the text is wrapped in the "*" wildcards of
                    ' Access LIKE. For example, "12" becomes "*12*" and matches any value that
                    ' contains 12. Every result ends in " AND " for the caller to trim.
                    stMakeLikeCondition = stColmun & " LIKE " & stSqlStrChk("*" & stTxt & "*", 1) & " AND "
                Case bForBrank
                    stMakeLikeCondition = stColmun & "=" & stSqlStrChk(stTxt, 1) & " AND "
            End Select
        Else
            Select Case oRbtn.Checked
                Case False
                    stMakeLikeCondition = stColmun & " LIKE " & stSqlStrChk("*" & stTxt & "*", 1) & " AND "
                Case bForBrank
                    ' The exact door-number match passes mode 0 to stSqlStrChk, while the text
                    ' branch above passes mode 1.
                    stMakeLikeCondition = stColmun & "=" & stSqlStrChk(stTxt, 0) & " AND "
            End Select
        End If

    End Function

    ''' <summary>
    ''' 扉情報を検索する
    ''' </summary>
    ''' <param name="stSql">検索条件（SQL）</param>
    ''' <param name="frm">フォーム情報</param>
    ''' <remarks></remarks>
    Public Sub subGetUsersList(ByRef frm As frmMain, ByRef stSql As String)

        ' Fills the grid from the grid-mode query of stGetSearchCondition_DI. Records must arrive
        ' sorted by DOORNO, because only consecutive records of the same door are merged into one
        ' row.
        Const methodName As String = NameSpaceName & ClassName & "subGetUsersList"

        'ログ開始
        subOutputSysLog(methodName, METHOD_START)

        ' Any DAO or grid error from here on jumps to ERROR_EXIT, which shows a message and closes
        ' whatever was opened. The grid may then hold partial results.
        On Error GoTo ERROR_EXIT

        Dim dbsNwd As Database                 'Databaseオブジェクト
        Dim rsAtd As Recordset                 'Recordsetオブジェクト

        'データベースを開く
        dbsNwd = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=DB_PASSWORD")
        ' The database is opened read-only (third OpenDatabase argument True) and read through a
        ' snapshot, since this routine only reads.
        rsAtd = dbsNwd.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

        With frm
            '扉情報の表示クリア
            .dgv_DI.RowCount = 0
            ' Door number of the previous record. Starting empty makes the first record always
            ' open a new grid row.
            Dim doorNo As String = ""
            If Not rsAtd.EOF Then
                '検索結果を記録
                While Not rsAtd.EOF
                    'データグリッドビューに表示
                    If doorNo <> stChkNull(rsAtd.Fields("DOORNO").Value, 1) Then
                        ' New door: a row is added and the door-level columns are taken from this
                        ' record. The door-number and ID cells are made read-only.
                        .dgv_DI.RowCount = .dgv_DI.RowCount + 1
                        .dgv_DI(1, .dgv_DI.RowCount - 1).Value = stChkNull(rsAtd.Fields("DOORNO").Value, 1)                    '扉番号
                        .dgv_DI(1, .dgv_DI.RowCount - 1).ReadOnly = True
                        .dgv_DI(2, .dgv_DI.RowCount - 1).Value = stChkNull(rsAtd.Fields("NOTES").Value, 1)                     '備考
                        ' A Null DOORTYPE leaves the combo cell empty. Otherwise the value is
                        ' converted to Integer so that it matches the Integer Value member bound
                        ' in subInit_DI.
                        If stChkNull(rsAtd.Fields("DOORTYPE").Value, 1) <> "" Then
                            .dgv_DI(3, .dgv_DI.RowCount - 1).Value = CType(rsAtd.Fields("DOORTYPE").Value, Integer)             '扉タイプ
                        End If
                        ' When DataType is 0 or 2, column 4 shows IDM; for any other DataType it
                        ' shows EMPCD.
                        Select Case tSysInfo.DataType
                            Case 0, 2
                                .dgv_DI(4, .dgv_DI.RowCount - 1).Value = stChkNull(rsAtd.Fields("IDM").Value, 1)                '登録IDm
                            Case Else
                                If tSysInfo.SSFCFlg = 0 Then
                                    .dgv_DI(4, .dgv_DI.RowCount - 1).Value = stChkNull(rsAtd.Fields("EMPCD").Value, 1)          '登録ID
                                Else
                                    .dgv_DI(4, .dgv_DI.RowCount - 1).Value = stChkNull(rsAtd.Fields("EMPCD").Value, 1)          '登録ID
                                End If
                        End Select
                        .dgv_DI(4, .dgv_DI.RowCount - 1).ReadOnly = True
                        .dgv_DI(6, .dgv_DI.RowCount - 1).Value = stChkNull(rsAtd.Fields("COMPANYCODE").Value, 1)               '企業コード
                        .dgv_DI(7, .dgv_DI.RowCount - 1).Value = stChkNull(rsAtd.Fields("BOARDNO").Value, 1)                   '基板番号
                        .dgv_DI(8, .dgv_DI.RowCount - 1).Value = stChkNull(rsAtd.Fields("SERIALNO").Value, 1)                  'シリアルNo
                        .dgv_DI(9, .dgv_DI.RowCount - 1).Value = stChkNull(rsAtd.Fields("LOTNO").Value, 1)                     'ロットNo
                        .dgv_DI(10, .dgv_DI.RowCount - 1).Value = stChkNull(rsAtd.Fields("HISTGETTIME").Value, 1)                '最終アクセス時刻
                        ' Column 12 holds the door's USERSID list, in the same order as the IDs in
                        ' column 4.
                        .dgv_DI(12, .dgv_DI.RowCount - 1).Value = stChkNull(rsAtd.Fields("USERSID").Value, 1)                  'USERSID
                    Else
                        ' Same door as the previous record: this user is appended to the last grid
                        ' row with "/" as the separator.
                        Select Case tSysInfo.DataType
                            Case 0, 2
                                .dgv_DI(4, .dgv_DI.RowCount - 1).Value &= "/" & stChkNull(rsAtd.Fields("IDM").Value, 1)         '登録IDm
                            Case Else
                                If tSysInfo.SSFCFlg = 0 Then
                                    .dgv_DI(4, .dgv_DI.RowCount - 1).Value &= "/" & stChkNull(rsAtd.Fields("EMPCD").Value, 1)   '登録ID
                                Else
                                    .dgv_DI(4, .dgv_DI.RowCount - 1).Value &= "/" & stChkNull(rsAtd.Fields("EMPCD").Value, 1)   '登録ID
                                End If
                        End Select
                        ' Example: door 5 linked to users 10 and 11 gives a single grid row whose
                        ' USERSID cell is "10/11", with the two IDs in column 4 joined the same
                        ' way.
                        .dgv_DI(12, .dgv_DI.RowCount - 1).Value &= "/" & stChkNull(rsAtd.Fields("USERSID").Value, 1)           'USERSID
                    End If

                    ' Set after the row is written, so the next record is compared with this door.
                    doorNo = stChkNull(rsAtd.Fields("DOORNO").Value, 1)

                    rsAtd.MoveNext()
                End While
                ' Leaves one blank row below the results.
                .dgv_DI.RowCount = .dgv_DI.RowCount + 1

                '検索済みフラグセット
                isSearch_DI = True

            Else
                '0件の場合
                .dgv_DI.RowCount = 1
                ' With no match the grid keeps a single blank row, and isSearch_DI keeps its
                ' previous value.
                MsgBox("検索条件に合致する情報はありませんでした。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            End If
        End With

        'オブジェクト変数の解放
        rsAtd.Close()
        rsAtd = Nothing
        dbsNwd.Close()
        dbsNwd = Nothing

        'ログ終了
        subOutputSysLog(methodName, METHOD_END)

        Exit Sub

' Reached from any runtime error after On Error. The recordset and database are closed only if
' they were assigned before the error.
ERROR_EXIT:


        '例外が発生した時の処理
        MsgBox("扉情報の検索に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)

        'オブジェクト変数の解放
        If Not IsNothing(rsAtd) Then
            rsAtd.Close()
            rsAtd = Nothing
        End If
        If Not IsNothing(dbsNwd) Then
            dbsNwd.Close()
            dbsNwd = Nothing
        End If

        'ログ終了
        subOutputSysLog(methodName, METHOD_END)

    End Sub

    ''' <summary>
    ''' 入力チェックを行う
    ''' </summary>
    ''' <returns>True:エラー無し、False：エラー有り</returns>
    ''' <remarks></remarks>
    Public Function bInputChk_DI(ByVal frm As frmMain) As Boolean

        ' Validates new grid rows before bUpdate_DI writes them. The database is opened read-only
        ' because only COUNT queries run here.
        Const methodName As String = NameSpaceName & ClassName & "bInputChk_DI"

        'ログ開始
        subOutputSysLog(methodName, METHOD_START)

        On Error GoTo ERROR_EXIT

        '原則はFalseを返す
        bInputChk_DI = False

        ' Only rows whose status cell is "I" are checked; rows marked "U" or blank pass without
        ' checks.
        Dim dbsNwd As Database                 'Databaseオブジェクト
        Dim rsAtd As Recordset                 'Recordsetオブジェクト
        Dim stSql As String              'String

        'データベースを開く
        dbsNwd = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=DB_PASSWORD")

        With frm
            ' The first failing row ends the check: the user sees one message and the function
            ' returns False through ERROR_EXIT.
            For i As Integer = 0 To .dgv_DI.RowCount - 1
                If .dgv_DI(11, i).Value = "I" Then
                    '新規追加行の場合

                    'データグリッドビュー自体の入力チェック

                    '扉番号
                    If .dgv_DI(1, i).Value = "" Then
                        ' Row numbers in the messages are 1-based, so grid row 0 is reported as
                        ' row 1.
                        MsgBox((i + 1) & "行目：扉番号を入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                        GoTo ERROR_EXIT
                    End If
                    ' Runs before the door number is used in the COUNT query below.
                    If IsNumeric(.dgv_DI(1, i).Value) = False Then
                        MsgBox((i + 1) & "行目：扉番号は数値で入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                        GoTo ERROR_EXIT
                    End If

                    '扉番号が既に登録されている場合
                    stSql = "SELECT COUNT(*) AS CNT FROM DOORS WHERE DOORNO = " & stChkNull(.dgv_DI(1, i).Value, 1)
                    ' COUNT(*) always returns one record, so the EOF test is only a guard and CNT
                    ' decides.
                    rsAtd = dbsNwd.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

                    If Not rsAtd.EOF Then
                        If CType(rsAtd.Fields("CNT").Value, Integer) > 0 Then
                            MsgBox((i + 1) & "行目：既に登録されている扉番号です。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                            GoTo ERROR_EXIT
                        End If
                    End If
                    ' Closed inside the loop because the next new row opens a fresh recordset into
                    ' the same variable.
                    rsAtd.Close()
                    rsAtd = Nothing

                    '扉番号がデータグリッドビュー内の複数行に既に入力されている場合
                    For j As Integer = 0 To .dgv_DI.RowCount - 1
                        If i <> j Then
                            ' Compares this new row's door number with every other grid row, new
                            ' or loaded. For example, two new rows both holding 7 stop the check
                            ' at the first of them.
                            If .dgv_DI(1, i).Value = .dgv_DI(1, j).Value Then
                                MsgBox((i + 1) & "行目：扉番号が重複しています。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                                GoTo ERROR_EXIT
                            End If
                        End If
                    Next

                End If
            Next
        End With

        ' Reached only when every new row has passed. This is the only place that sets True.
        dbsNwd.Close()
        dbsNwd = Nothing
        bInputChk_DI = True

        'ログ終了
        subOutputSysLog(methodName, METHOD_END)

        Exit Function

' On error, or after a check's message, this returns False.
ERROR_EXIT:

        'オブジェクト変数の解放
        If Not IsNothing(rsAtd) Then
            rsAtd.Close()
            rsAtd = Nothing
        End If
        If Not IsNothing(dbsNwd) Then
            dbsNwd.Close()
            dbsNwd = Nothing
        End If

        'ログ終了
        subOutputSysLog(methodName, METHOD_END)

    End Function

    ''' <summary>
    ''' 登録・更新処理を行う
    ''' </summary>
    ''' <param name="frm">フォーム情報</param>
    ''' <returns>True:登録成功、False：登録失敗</returns>
    ''' <remarks></remarks>
    Public Function bUpdate_DI(ByVal frm As frmMain) As Boolean

        ' Writes every grid row marked "I" as an INSERT and every row marked "U" as an UPDATE. The
        ' function returns True only after the commit and the grid clean-up.
        Const methodName As String = NameSpaceName & ClassName & "bUpdate_DI"

        'ログ開始
        subOutputSysLog(methodName, METHOD_START)

        On Error GoTo ERROR_EXIT

        '原則はFalseを返す
        bUpdate_DI = False


        Dim dbsNwd As Database                 'Databaseオブジェクト
        Dim wsNwd As Workspace                 'Workspaceオブジェクト
        Dim stSql As String              'String
        Dim bTransFlg As Boolean = False

        'データベースを開く
        wsNwd = DAODBEngine_definst.Workspaces(0)
        ' Opened writable (third argument False) because this function inserts and updates.
        dbsNwd = wsNwd.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=DB_PASSWORD")

        ' All rows are written in one transaction. bTransFlg tells ERROR_EXIT that Rollback is
        ' needed, so a failure on any row also discards the rows already written.
        wsNwd.BeginTrans()
        bTransFlg = True
        With frm
            For i As Integer = 0 To .dgv_DI.RowCount - 1
                ' Rows with any other status, including blank rows, are not written.
                If .dgv_DI(11, i).Value = "I" Then
                    '登録の場合
                    stSql = "INSERT INTO DOORS (DOORNO,DOORTYPE,BOARDNO,SERIALNO,LOTNO,NOTES,COMPANYCODE) VALUES("
                    ' Door number and type pass mode 0 to stSqlStrChk, and the text columns pass
                    ' mode 1. The grid columns are read in the order 1, 3, 7, 8, 9, 2, 6 to match
                    ' the INSERT column list, so both must change together.
                    stSql &= stSqlStrChk(.dgv_DI(1, i).Value, 0) & ","      '扉番号 
                    stSql &= stSqlStrChk(.dgv_DI(3, i).Value, 0) & ","      '扉タイプ 
                    stSql &= stSqlStrChk(.dgv_DI(7, i).Value, 1) & ","      '基板番号 
                    stSql &= stSqlStrChk(.dgv_DI(8, i).Value, 1) & ","      'シリアルNo.
                    stSql &= stSqlStrChk(.dgv_DI(9, i).Value, 1) & ","      'ロットNo.
                    stSql &= stSqlStrChk(.dgv_DI(2, i).Value, 1) & ","      '備考 
                    stSql &= stSqlStrChk(.dgv_DI(6, i).Value, 1) & ")"      '企業コード 

                    dbsNwd.Execute(stSql, DAO.RecordsetOptionEnum.dbFailOnError)

                    'SQLログ出力
                    subOutputSqlLog(stSql)

                ElseIf .dgv_DI(11, i).Value = "U" Then
                    '更新の場合
                    stSql = "UPDATE DOORS SET "
                    stSql &= "DOORTYPE=" & stSqlStrChk(.dgv_DI(3, i).Value, 0) & ","        '扉タイプ
                    stSql &= "BOARDNO=" & stSqlStrChk(.dgv_DI(7, i).Value, 1) & ","         '基板番号
                    stSql &= "SERIALNO=" & stSqlStrChk(.dgv_DI(8, i).Value, 1) & ","        'シリアルNo.
                    stSql &= "LOTNO=" & stSqlStrChk(.dgv_DI(9, i).Value, 1) & ","           'ロットNo.
                    stSql &= "NOTES=" & stSqlStrChk(.dgv_DI(2, i).Value, 1) & ","           '備考
                    stSql &= "COMPANYCODE=" & stSqlStrChk(.dgv_DI(6, i).Value, 1) & " "     '企業コード
                    ' DOORNO is the key of the update and is never changed by it.
                    stSql &= "WHERE DOORNO=" & stSqlStrChk(.dgv_DI(1, i).Value, 0)

                    ' dbFailOnError makes a failed statement raise an error, which the On Error
                    ' handler turns into a rollback.
                    dbsNwd.Execute(stSql, DAO.RecordsetOptionEnum.dbFailOnError)

                    'SQLログ出力
                    subOutputSqlLog(stSql)

                End If

            Next
        End With

        ' The commit comes before any grid change, so after a failed save the "I" and "U" markers
        ' remain and the user can save again.
        wsNwd.CommitTrans()
        dbsNwd.Close()
        dbsNwd = Nothing
        wsNwd.Close()
        wsNwd = Nothing

        '登録・更新後の処理
        With frm
            ' Second pass over the saved rows: new rows get a read-only door number, each saved
            ' row loses its status, and one operation log line is written per door.
            For i As Integer = 0 To .dgv_DI.RowCount - 1
                Dim stMsg As String
                If .dgv_DI(11, i).Value = "I" Then
                    '登録後の処理
                    '扉情報編集不可設定
                    .dgv_DI(1, i).ReadOnly = True
                    '変更ステータスのクリア
                    .dgv_DI(11, i).Value = ""
                    '操作ログを出力
                    stMsg = "扉番号：" & .dgv_DI(1, i).Value & "を登録しました。"
                    subOutputLog(stMsg, 0)

                ElseIf .dgv_DI(11, i).Value = "U" Then
                    '更新後の処理
                    '変更ステータスのクリア
                    .dgv_DI(11, i).Value = ""
                    '操作ログを出力
                    stMsg = "扉番号：" & .dgv_DI(1, i).Value & "を修正しました。"
                    subOutputLog(stMsg, 0)

                End If
            Next
        End With

        bUpdate_DI = True

        'ログ終了
        subOutputSysLog(methodName, METHOD_END)

        Exit Function

ERROR_EXIT:

        'オブジェクト変数の解放
        If Not IsNothing(dbsNwd) Then
            dbsNwd.Close()
            dbsNwd = Nothing
        End If
        If Not IsNothing(wsNwd) Then
            ' Rollback runs only after BeginTrans. An error while the database is being opened
            ' leaves bTransFlg False.
            If bTransFlg = True Then wsNwd.Rollback()
            wsNwd.Close()
            wsNwd = Nothing
        End If

        'ログ終了
        subOutputSysLog(methodName, METHOD_END)

    End Function


    ''' <summary>
    ''' 削除処理を行う
    ''' </summary>
    ''' <param name="doorNo">扉番号</param>
    ''' <returns>True:削除成功、False：削除失敗</returns>
    ''' <remarks></remarks>
    Public Function bDelete_DI(doorNo As Integer) As Boolean

        ' Removes one door and all its user links, returning True only after both deletes are
        ' committed.
        Const methodName As String = NameSpaceName & ClassName & "bDelete_DI"

        'ログ開始
        subOutputSysLog(methodName, METHOD_START)

        On Error GoTo ERROR_EXIT

        '原則はFalseを返す
        bDelete_DI = False


        Dim dbsNwd As Database                 'Databaseオブジェクト
        Dim wsNwd As Workspace                 'Workspaceオブジェクト
        Dim bTransFlg As Boolean = False
        Dim stSql As String              'String

        'データベースを開く
        wsNwd = DAODBEngine_definst.Workspaces(0)
        ' Opened writable because rows are deleted.
        dbsNwd = wsNwd.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=DB_PASSWORD")

        wsNwd.BeginTrans()
        bTransFlg = True
        stSql = "DELETE FROM DOORUSER WHERE DOORNO=" &
                stSqlStrChk(doorNo, 0)

        ' DOORUSER links go before the DOORS row, in the same transaction. After the commit no
        ' link to the deleted door remains, and an error in either statement rolls back both.
        dbsNwd.Execute(stSql, DAO.RecordsetOptionEnum.dbFailOnError)

        'SQLログ出力
        subOutputSqlLog(stSql)

        stSql = "DELETE FROM DOORS WHERE DOORNO=" &
                stSqlStrChk(doorNo, 0)

        dbsNwd.Execute(stSql, DAO.RecordsetOptionEnum.dbFailOnError)

        'SQLログ出力
        subOutputSqlLog(stSql)

        '操作ログを出力
        Dim stMsg As String = "扉番号：" & doorNo & "を削除しました。"
        subOutputLog(stMsg, 0)

        wsNwd.CommitTrans()
        dbsNwd.Close()
        dbsNwd = Nothing
        wsNwd.Close()
        wsNwd = Nothing


        bDelete_DI = True

        'ログ終了
        subOutputSysLog(methodName, METHOD_END)

        Exit Function

ERROR_EXIT:

        'オブジェクト変数の解放
        If Not IsNothing(dbsNwd) Then
            dbsNwd.Close()
            dbsNwd = Nothing
        End If
        If Not IsNothing(wsNwd) Then
            If bTransFlg = True Then wsNwd.Rollback()
            wsNwd.Close()
            wsNwd = Nothing
        End If

        'ログ終了
        subOutputSysLog(methodName, METHOD_END)

    End Function

    ''' <summary>
    ''' Excel出力処理を行う
    ''' </summary>
    ''' <param name="frm">フォーム</param>
    ''' <remarks></remarks>
    Public Sub subOutputExcel_DI(ByVal frm As frmMain)

        'オブジェクトの作成
        Dim objExcel As Object
        Dim objSheets As Object
        Dim objBook As Object
        Dim stFileAdress As String

        'DAO用変数
        Dim dbsNwd As DAO.Database                          'Databaseオブジェクト
        Dim rsNwd As DAO.Recordset                          'Recordsetオブジェクト
        dbsNwd = Nothing
        rsNwd = Nothing

        ' The file is chosen first; cancelling the dialog skips everything, including starting
        ' Excel.
        Dim objSaveDlg As New SaveFileDialog()

        Dim stSql As String


        '初期表示するファイルパス
        objSaveDlg.InitialDirectory = "C:\"
        'ファイルの種類を設定
        objSaveDlg.Filter = "Excelファイル|*.xls;*.xlsx|すべて|*.*"
        'タイトルを設定する
        objSaveDlg.Title = "保存先のファイルを選択してください"

        'ダイアログを表示する
        If objSaveDlg.ShowDialog() = DialogResult.OK Then

            Try
                'Excelアプリケーションの生成と起動
                objExcel = CreateObject("Excel.Application")
                ' Excel runs hidden, and the first sheet of a new workbook receives the data.
                objExcel.visible = False                                'Excelを非表示
                objBook = objExcel.Workbooks.add()                      '新規ブックの作成・追加
                objSheets = objExcel.sheets(1)                          'Excelシート

                'ファイルパス指定
                stFileAdress = objSaveDlg.FileName                      'ファイル名
                ' -1 selects the export query built from the same filter controls as the grid
                ' search. The sheet holds whatever the current filters match, whether or not a
                ' search was run.
                stSql = stGetSearchCondition_DI(frm, -1)                '検索条件

                'データベースを開く
                dbsNwd = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=DB_PASSWORD")
                'データセットを開く
                rsNwd = dbsNwd.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

                'カラムの書式指定及び、Excel1行目にタイトルを記載
                subSetValueForExcel(objSheets, rsNwd)

                ' Turned off so that SaveAs overwrites an existing file without asking.
                objExcel.DisplayAlerts = False
                'ファイルの上書き保存
                If objExcel.Version = "12.0" OrElse objExcel.Version = "14.0" Then
                    objBook.SaveAs(stFileAdress, 56)                    'Excel2007・Excel2010の場合
                Else
                    objBook.SaveAs(stFileAdress)                        'その他のバージョン
                End If
                objBook.SaveAs(stFileAdress)

                MsgBox("Excel書き出しが完了しました。", MsgBoxStyle.Information, My.Application.Info.Title)

            Catch ex As Exception
                '例外が発生した時の処理
                MsgBox(ex.ToString())
            Finally

                'オブジェクトの解放
                If Not IsNothing(objSheets) Then
                    ' Objects are released in dependency order: sheet, then the book closed
                    ' without saving again, then Excel quit, then the DAO recordset and database.
                    ' Each step checks for Nothing because an error may occur before the object
                    ' exists.
                    subReleaseComObject(objSheets)
                    objSheets = Nothing
                End If
                If Not IsNothing(objBook) Then
                    objBook.Close(False)
                    subReleaseComObject(objBook)
                    objBook = Nothing
                End If
                If Not IsNothing(objExcel) Then
                    objExcel.Quit()
                    subReleaseComObject(objExcel)
                    objExcel = Nothing
                End If
                If Not IsNothing(rsNwd) Then
                    rsNwd.Close()
                    rsNwd = Nothing
                End If
                If Not IsNothing(dbsNwd) Then
                    dbsNwd.Close()
                    dbsNwd = Nothing
                End If
                ' A full collection lets the runtime release COM wrappers that were never stored
                ' in a variable, such as the one created by objExcel.Workbooks, so the Excel
                ' process can end.
                GC.Collect(2)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Excel出力用のカラム書式設定
    ''' </summary>
    ''' <param name="objSheets">Excel出力項目</param>
    ''' <param name="oRec">オープンレコードセット</param>
    ''' <remarks></remarks>
    Private Sub subSetValueForExcel(ByRef objSheets As Object, ByRef oRec As DAO.Recordset)
        Dim i As Integer
        'COMオブジェクトを格納する汎用変数
        Dim obj As Object
        Dim objCell As Object
        Dim objRange As Object
        Dim objBorder As Object

        ' Columns A to P, all 16 used columns, get text format "@" before any value is written, so
        ' IDs and codes keep their exact characters instead of being turned into numbers or dates.
        obj = objSheets
        objRange = obj.Range("A:P")
        objRange.NumberFormatLocal = "@"
        subReleaseComObject(objRange)
        objRange = Nothing

        '列ヘッダーに罫線をセット

        objRange = obj.Range("A1:P1")
        'Top assignment
        objBorder = objRange.Borders(8)
        objBorder.LineStyle = 1
        subReleaseComObject(objBorder)
        objBorder = Nothing

        'Left assignment
        objBorder = objRange.Borders(7)
        objBorder.LineStyle = 1
        subReleaseComObject(objBorder)
        objBorder = Nothing

        'Bottom assignment
        objBorder = objRange.Borders(9)
        objBorder.LineStyle = 1
        subReleaseComObject(objBorder)
        objBorder = Nothing

        'Right assignment
        objBorder = objRange.Borders(10)
        objBorder.LineStyle = 1
        subReleaseComObject(objBorder)
        objBorder = Nothing

        'Vertical assignment
        objBorder = objRange.Borders(11)
        objBorder.LineStyle = 1
        subReleaseComObject(objBorder)
        objBorder = Nothing

        subReleaseComObject(objRange)
        objRange = Nothing

        'ヘッダー項目をセット
        objCell = obj.Cells(1, 1)
        ' The header texts in columns 1 to 16 line up with the data written in the loop below, so
        ' changing one order means changing the other.
        objCell.value = "扉番号"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 2)
        objCell.value = "備考"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 3)
        objCell.value = "企業コード"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 4)
        objCell.value = "基板番号"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 5)
        objCell.value = "シリアルNo"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 6)
        objCell.value = "ロットNo"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 7)
        objCell.value = "R/Wタイプ"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 8)
        objCell.value = "同期時刻"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 9)
        ' Headers 9 and 10 come from the strIDMUID and strID variables rather than fixed text.
        objCell.value = strIDMUID
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 10)
        objCell.value = strID
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 11)
        objCell.value = "氏名"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 12)
        objCell.value = "氏名カナ"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 13)
        objCell.value = "有無効フラグ"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 14)
        objCell.value = "有効期限"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 15)
        objCell.value = "認証フラグ"
        subReleaseComObject(objCell)
        objCell = Nothing
        objCell = obj.Cells(1, 16)
        objCell.value = "利用者備考"
        subReleaseComObject(objCell)
        objCell = Nothing

        ' Data starts on sheet row 2, below the header, and i rises by one per record, so N
        ' records fill rows 2 to N+1.
        i = 2
        While Not oRec.EOF
            'セルの罫線をセット
            objRange = obj.Range("A" & i & ":P" & i)
            'Top assignment
            objBorder = objRange.Borders(8)
            objBorder.LineStyle = 1
            subReleaseComObject(objBorder)
            objBorder = Nothing

            'Left assignment
            objBorder = objRange.Borders(7)
            objBorder.LineStyle = 1
            subReleaseComObject(objBorder)
            objBorder = Nothing

            'Bottom assignment
            objBorder = objRange.Borders(9)
            objBorder.LineStyle = 1
            subReleaseComObject(objBorder)
            objBorder = Nothing

            'Right assignment
            objBorder = objRange.Borders(10)
            objBorder.LineStyle = 1
            subReleaseComObject(objBorder)
            objBorder = Nothing

            'Vertical assignment
            objBorder = objRange.Borders(11)
            objBorder.LineStyle = 1
            subReleaseComObject(objBorder)
            objBorder = Nothing

            subReleaseComObject(objRange)
            objRange = Nothing

            '扉番号
            objCell = obj.Cells(i, 1)
            ' Each field goes through stChkNull with mode 1 before it is written. The sheet's
            ' column order differs from the SELECT order, because fields are read by name.
            objCell.value = stChkNull(oRec.Fields("DOORNO").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            '扉備考
            objCell = obj.Cells(i, 2)
            objCell.value = stChkNull(oRec.Fields("NOTES_DOOR").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            '企業コード
            objCell = obj.Cells(i, 3)
            objCell.value = stChkNull(oRec.Fields("COMPANYCODE").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            '基板番号
            objCell = obj.Cells(i, 4)
            objCell.value = stChkNull(oRec.Fields("BOARDNO").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            'シリアルNo
            objCell = obj.Cells(i, 5)
            objCell.value = stChkNull(oRec.Fields("SERIALNO").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            'ロットNo
            objCell = obj.Cells(i, 6)
            objCell.value = stChkNull(oRec.Fields("LOTNO").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            'R/Wタイプ
            objCell = obj.Cells(i, 7)
            ' The door type, valid flag and cert flag are passed through stGetDoorTypeCodeData,
            ' stGetValidFlgCodeData and stGetCertFlgCodeData instead of being written raw.
            objCell.value = stGetDoorTypeCodeData(stChkNull(oRec.Fields("DOORTYPE").Value, 1))
            subReleaseComObject(objCell)
            objCell = Nothing
            '同期時刻
            objCell = obj.Cells(i, 8)
            objCell.value = stChkNull(oRec.Fields("SYNCTIME").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            '登録IDm
            objCell = obj.Cells(i, 9)
            objCell.value = stChkNull(oRec.Fields("IDM").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            '表示ID
            objCell = obj.Cells(i, 10)
            objCell.value = stChkNull(oRec.Fields("EMPCD").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            '氏名
            objCell = obj.Cells(i, 11)
            objCell.value = stChkNull(oRec.Fields("EMPNM").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            '氏名カナ
            objCell = obj.Cells(i, 12)
            objCell.value = stChkNull(oRec.Fields("EMPKN").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            '有効無効フラグ
            objCell = obj.Cells(i, 13)
            objCell.value = stGetValidFlgCodeData(stChkNull(oRec.Fields("VALIDFLG").Value, 1))
            subReleaseComObject(objCell)
            objCell = Nothing
            '有効期限
            objCell = obj.Cells(i, 14)
            objCell.value = stChkNull(oRec.Fields("VALIDTERM").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing
            '認証フラグ
            objCell = obj.Cells(i, 15)
            objCell.value = stGetCertFlgCodeData(stChkNull(oRec.Fields("CERTFLG").Value, 1))
            subReleaseComObject(objCell)
            objCell = Nothing
            '利用者備考
            objCell = obj.Cells(i, 16)
            objCell.value = stChkNull(oRec.Fields("NOTES_USER").Value, 1)
            subReleaseComObject(objCell)
            objCell = Nothing

            i = i + 1
            oRec.MoveNext()
        End While

        ' Only the local reference is dropped here; subOutputExcel_DI releases the sheet through
        ' objSheets.
        obj = Nothing

    End Sub

    ''' <summary>
    ''' CSV出力を行う
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub subOutputCsv()

        'オブジェクトの作成
        Dim objSaveDlg As SaveFileDialog
        Dim stMsg As String
        Dim sTitle As String
        Dim sRet As String
        Dim iDoorNo As Integer

        'DAO用変数
        Dim dbsNwd As DAO.Database                          'Databaseオブジェクト
        Dim rsNwd As DAO.Recordset                          'Recordsetオブジェクト
        dbsNwd = Nothing
        rsNwd = Nothing

        Dim stSql As String


        'メッセージ設定
        sTitle = "SecureStorage"
        ' An empty answer, which is also what InputBox returns on Cancel, means all doors. The
        ' same string becomes the CSV's first line.
        stMsg = "CSV書き出しを行う扉番号を入力してください。" & vbCrLf & "※全扉の場合は未入力"
        'ダイアログを表示する
        sRet = InputBox(stMsg, sTitle)

        Try

            '存在チェック
            If sRet <> "" Then
                '扉番号は数値のみ受け付ける
                If Not Integer.TryParse(sRet, iDoorNo) Then
                    ' Any text that is not an integer gets the same message as an unknown door.
                    MsgBox("登録されていない扉番号です。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Exit Sub
                End If

                'データベースを開く
                dbsNwd = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=DB_PASSWORD")

                ' iDoorNo is an Integer, so the query text holds only its digits and an optional
                ' sign.
                stSql = "SELECT * FROM DOORS WHERE DOORNO = " & iDoorNo
                rsNwd = dbsNwd.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

                ' A snapshot's RecordCount is 0 when no row matches. Exit Sub still runs Finally,
                ' which closes the open recordset and database.
                If rsNwd.RecordCount <= 0 Then
                    'データが存在しない場合
                    MsgBox("登録されていない扉番号です。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Exit Sub
                End If
                ' Closed before the save dialog, so no connection is held while the user picks a
                ' file.
                rsNwd.Close() : rsNwd = Nothing
                dbsNwd.Close() : dbsNwd = Nothing

            End If

            objSaveDlg = New SaveFileDialog()
            '初期表示するファイルパス
            objSaveDlg.InitialDirectory = "C:\"
            'ファイルの種類を設定
            objSaveDlg.Filter = "CSVファイル|*.csv|すべてのファイル|*.*"
            'タイトルを設定する
            objSaveDlg.Title = "保存先のファイルを選択してください"

            'ダイアログを表示する
            If objSaveDlg.ShowDialog() = DialogResult.OK Then

                'csv用ファイル出力
                Dim fp As Short = FreeFile()
                ' OpenMode.Output creates the file or truncates an existing one.
                FileOpen(fp, objSaveDlg.FileName, OpenMode.Output)
                PrintLine(fp, sRet)
                PrintLine(fp, "扉番号,IDm,ID")

                'データベースを開く
                dbsNwd = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=DB_PASSWORD")
                ' Links are sorted by door, so each door's lines are consecutive, which
                ' subInputCsv relies on because it checks a door only when the number changes.
                If sRet = "" Then
                    stSql = "SELECT DU.DOORNO,U.IDM,U.EMPCD FROM DOORUSER DU LEFT JOIN USERS U ON DU.USERSID = U.USERSID ORDER BY DU.DOORNO"
                Else
                    stSql = "SELECT DU.DOORNO,U.IDM,U.EMPCD FROM DOORUSER DU LEFT JOIN USERS U ON DU.USERSID = U.USERSID WHERE DU.DOORNO = " & iDoorNo & " ORDER BY DU.DOORNO"
                End If
                rsNwd = dbsNwd.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

                While Not rsNwd.EOF
                    ' One line per link: door, IDm, ID. A link whose user is absent from USERS
                    ' gives empty second and third fields.
                    PrintLine(fp, stChkNull(rsNwd.Fields("DOORNO").Value, 1) & "," & stChkNull(rsNwd.Fields("IDM").Value, 1) & "," & stChkNull(rsNwd.Fields("EMPCD").Value, 1))
                    rsNwd.MoveNext()
                End While
                FileClose(fp)

                MsgBox("CSV書き出しが完了しました。", MsgBoxStyle.Information, My.Application.Info.Title)

            End If

        Catch ex As Exception
            '例外が発生した時の処理
            MsgBox(ex.ToString())
        Finally

            'オブジェクトの解放
            If Not IsNothing(rsNwd) Then
                rsNwd.Close()
                rsNwd = Nothing
            End If
            If Not IsNothing(dbsNwd) Then
                dbsNwd.Close()
                dbsNwd = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' CSV取込を行う
    ''' </summary>
    ''' <returns>True-完了 False-エラー終了</returns>
    ''' <remarks></remarks>
    Public Function subInputCsv() As Boolean

        '原則はFalseを返す
        subInputCsv = False
        'オブジェクトの作成
        Dim objOpenDlg As OpenFileDialog
        Dim fp As Short

        'DAO用変数
        Dim wsNwd As DAO.Workspace                          'Workspaceオブジェクト
        Dim dbsNwd As DAO.Database = Nothing                'Databaseオブジェクト
        Dim rsNwd As DAO.Recordset = Nothing                'Recordsetオブジェクト
        Dim stSql As String
        Dim stPreKey As String
        Dim dataBuf As String
        Dim stLine As String
        Dim stUsersID As String
        Dim bTransFlg As Boolean = False
        Dim stIDm As Object
        Dim stID As Object

        ' Reads a CSV in the layout that subOutputCsv writes and replaces DOORUSER links in one
        ' transaction. Returns True only after the commit.
        wsNwd = Nothing

        Try

            objOpenDlg = New OpenFileDialog()
            '初期表示するファイルパス
            objOpenDlg.InitialDirectory = "C:\"
            'ファイルの種類を設定
            objOpenDlg.Filter = "CSVファイル|*.csv|すべてのファイル|*.*"
            'タイトルを設定する
            objOpenDlg.Title = "開くファイルを選択してください"

            'ダイアログを表示する
            If objOpenDlg.ShowDialog() = DialogResult.OK Then

                'csvファイルを開く
                fp = FreeFile()
                ' The file is opened before the database, and Finally closes it on every path.
                FileOpen(fp, objOpenDlg.FileName, OpenMode.Input)

                wsNwd = DAODBEngine_definst.Workspaces(0)
                'データベースを開く
                dbsNwd = wsNwd.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=DB_PASSWORD")

                ' The transaction covers the delete and every insert, so an exception caught below
                ' also undoes the delete.
                wsNwd.BeginTrans()
                bTransFlg = True

                '処理初期設定
                dataBuf = ""
                ' An empty file leaves dataBuf as "" and takes the delete-all branch.
                If Not EOF(fp) Then
                    dataBuf = LineInput(fp)                             '1レコード読込
                End If
                ' An empty first line deletes every DOORUSER link, so the file then defines the
                ' full set. A door number deletes only that door's links. CInt throws on a
                ' non-numeric first line, and the Catch rolls that back.
                If dataBuf = "" Then
                    stSql = "DELETE FROM DOORUSER"
                    dbsNwd.Execute(stSql, DAO.RecordsetOptionEnum.dbFailOnError)
                Else
                    'DOORUSERテーブルの処理
                    stSql = "DELETE FROM DOORUSER WHERE DOORNO = " & stSqlStrChk(CInt(dataBuf), 0)
                    dbsNwd.Execute(stSql, DAO.RecordsetOptionEnum.dbFailOnError)
                End If

                'ヘッダー行を読み飛ばす
                LineInput(fp)

                stPreKey = ""
                ' Each remaining line is door, IDm, ID, split on commas with no quote handling, so
                ' a field that contains a comma shifts the fields after it.
                While Not EOF(fp)

                    stLine = LineInput(fp)                          '1レコード読込
                    ' A line with fewer than three fields makes arrayData(1) or arrayData(2)
                    ' throw, and the Catch rolls back the whole import.
                    Dim arrayData As String() = Split(stLine, ",")  '行情報を配列に変換

                    ' An empty door number shows a message and leaves the function with its False
                    ' result.
                    If Len(arrayData(0).ToString) = 0 Then
                        MsgBox("扉番号は必須項目です。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                        Exit Function
                    End If

                    'キー（扉番号）が前回と異なる（新規読込の行）場合
                    If stPreKey <> arrayData(0).ToString Then
                        'DOORSテーブルの処理
                        'DOORSテーブルに扉番号が登録されているかどうかをチェック
                        stSql = "SELECT * FROM DOORS WHERE DOORNO = " & stSqlStrChk(CInt(arrayData(0).ToString), 0)
                        rsNwd = dbsNwd.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

                        '登録無しの場合はエラー
                        If rsNwd.RecordCount <= 0 Then
                            MsgBox("CSVファイルに登録されていない扉番号が入力されています。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                            Exit Function
                        End If

                        rsNwd.Close()
                        rsNwd = Nothing
                    End If

                    ' stGetUsersID resolves the user from the IDm and ID fields. When it returns
                    ' "", the line is passed over without a message.
                    stIDm = arrayData(1).ToString
                    stID = arrayData(2).ToString

                    '該当ユーザID取得
                    stUsersID = stGetUsersID(stIDm, stID)
                    'ユーザIDが存在する場合は、データ処理
                    If stUsersID <> "" Then
                        'DOORUSERテーブルの処理
                        stSql = "SELECT * FROM DOORUSER WHERE DOORNO = " & stSqlStrChk(CInt(arrayData(0).ToString), 0) & " AND USERSID = " & stSqlStrChk(stUsersID, 0)
                        ' The pair is inserted only if DOORUSER does not already hold it, so a
                        ' repeated line, or a link of a door that the first line did not clear,
                        ' adds no duplicate.
                        rsNwd = dbsNwd.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

                        If rsNwd.RecordCount <= 0 Then
                            stSql = "INSERT INTO DOORUSER(DOORNO,USERSID) VALUES(" &
                                    stSqlStrChk(CInt(arrayData(0).ToString), 0) & "," & stSqlStrChk(stUsersID, 0) & ")"
                            dbsNwd.Execute(stSql, DAO.RecordsetOptionEnum.dbFailOnError)
                        End If

                        rsNwd.Close()
                        rsNwd = Nothing
                    End If

                    ' Updated after the line is processed, so the next line is compared with this
                    ' door.
                    stPreKey = arrayData(0).ToString                '比較キーを更新

                End While

                ' bTransFlg is reset right after the commit, so the Catch does not roll back a
                ' finished transaction if a later step throws.
                wsNwd.CommitTrans()
                bTransFlg = False

                MsgBox("CSV読み込みが完了しました。", MsgBoxStyle.Information, My.Application.Info.Title)

                subInputCsv = True

            End If

        Catch ex As Exception

            '例外が発生した時の処理
            MsgBox(ex.ToString())

            'ロールバック
            If bTransFlg = True Then wsNwd.Rollback()

        Finally
            ' Runs on every path, including the early Exit Function exits, before the DAO objects
            ' are closed.
            FileClose(fp)

            'オブジェクトの解放
            If Not IsNothing(rsNwd) Then
                rsNwd.Close()
                rsNwd = Nothing
            End If
            If Not IsNothing(dbsNwd) Then
                dbsNwd.Close()
                dbsNwd = Nothing
            End If
            If Not IsNothing(wsNwd) Then
                wsNwd.Close()
                wsNwd = Nothing
            End If

        End Try

    End Function


End Module
