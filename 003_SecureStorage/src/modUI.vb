' Drives the user-information tab of the main form. It turns the search controls into one SQL
' query and loads the result into the dgv_UI grid. It validates and saves the grid's new and
' edited rows, deletes a user together with their door links, exports the query result to an Excel
' workbook, and reads a card into the current grid row. The grid is the shared state: column 12
' carries an "I" or "U" marker that bInputChk_UI and bUpdate_UI act on, column 11 holds USERSID
' for updates, and a ReadOnly key cell marks a row that already exists in the database. subInit_UI
' fills the combo boxes that subClear_UI and the search read by index, and tSysInfo.DataType with
' tSysInfo.SSFCFlg chooses which grid column serves as the user key throughout.
Imports Microsoft.VisualBasic.Compatibility.VB6

Module modUI

    ''' <summary>
    ''' 運用タイプ（SYSTEMINFO.DataType、設定タブの運用タイプの並び順）
    ''' </summary>
    Public Enum DataType As Short
        ''' <summary>
        ''' Values are stored as Short. The code groups 0 and 2 as modes keyed only by the card
        ''' value in grid column 1, and treats every other value as keyed by the ID in column 5.
        ''' </summary>
        dtIDmOnly = 0   ' Felica IDm運用
        dtID = 1        ' Felica ID運用
        dtUIDOnly = 2   ' Mifare UID運用
        dtUID = 3       ' Mifare ID運用
        dtIDm = 4       ' TypeB ID運用
    End Enum

    ''' <summary>
    ''' subOutputLogの出力レベル（0 正常、1 異常）
    ''' </summary>
    Public Enum LogMode As Short
        ''' <summary>
        ''' Only this member is defined, so every subOutputLog call in this module passes 0.
        ''' </summary>
        lgSuccesso = 0  ' 正常
    End Enum

    ''' <summary>
    ''' Fills the four search combo boxes, binds a shared 0–9 flag list to two grid combo columns,
    ''' and ends by resetting the tab through subClear_UI, which needs those combos filled because
    ''' it selects index 0 in each.
    ''' </summary>
    Public Sub subInit_UI(ByVal frm As frmMain)

        Dim dt As DataTable
        Dim i As Integer

        With frm
            Call subSetCmb_EmpNm(.cmbUserName_UI)
            Call subSetCmb_DoorNo(.cmbDoorNo_UI)
            Call subSetCmb_VldFlg(.cmbVldFlg_UI)
            Call subSetCmb_CertFlg(.cmbCertFlg_UI)

            ' One DataTable instance backs both combo columns. 0 is the only valid entry and 1
            ' through 9 all display as invalid, e.g. value 3 shows as "3:無効". Value is an Integer
            ' column, so cells in these columns must be given Integer values to match an item.
            dt = New DataTable("Valid")
            dt.Columns.Add("Display", GetType(String))
            dt.Columns.Add("Value", GetType(Integer))
            dt.Rows.Add("0:有効", 0)
            For i = 1 To 9
                dt.Rows.Add(i & ":無効", i)
            Next
            .UI_Column8.DataSource = dt
            .UI_Column8.ValueMember = "Value"
            .UI_Column8.DisplayMember = "Display"
            .UI_Column10.DataSource = dt
            .UI_Column10.ValueMember = "Value"
            .UI_Column10.DisplayMember = "Display"
            Call subSetComboCellMember(.dgv_UI)

        End With

        Call subClear_UI(frm)

    End Sub

    ''' <summary>
    ''' Builds the query from the search controls and hands it to subGetUsersList, which rebuilds
    ''' the grid from the result.
    ''' </summary>
    Public Sub subSearch_UI(ByVal frm As frmMain)

        Dim stSql As String

        stSql = stGetSearchCondition_UI(frm)
        If Len(stSql) = 0 Then
            Exit Sub
        End If

        Call subGetUsersList(frm, stSql)

    End Sub

    ''' <summary>
    ''' Returns a complete SELECT, ORDER BY included, for the current search controls. Filters are
    ''' joined with AND, so every filled control narrows the result, and with none filled the query
    ''' returns all users.
    ''' </summary>
    Private Function stGetSearchCondition_UI(ByVal frm As frmMain) As String

        Dim stSql As String
        Dim stTmp As String
        With frm

            ' DOORUSER is joined twice. DU supplies the doors listed for each user, while DU2 is
            ' used only by the door filter, so filtering on one door still returns all of that
            ' user's doors. The second join multiplies rows per user, and DISTINCT folds them back
            ' to one row per user–door pair.
            stSql = "SELECT DISTINCT " &
                        "U.USERSID," &
                        "U.IDM," &
                        "U.EMPCD," &
                        "U.EMPNM," &
                        "U.EMPKN," &
                        "DU.DOORNO," &
                        "U.NOTES AS NOTES_USER," &
                        "U.VALIDFLG," &
                        "U.VALIDTERM," &
                        "U.CERTFLG," &
                        "D.BOARDNO," &
                        "D.SERIALNO," &
                        "D.LOTNO," &
                        "D.NOTES AS NOTES_DOOR ," &
                        "D.DOORTYPE," &
                        "D.COMPANYCODE " &
                    "FROM ((USERS AS U " &
                    "LEFT JOIN DOORUSER AS DU ON U.USERSID=DU.USERSID) " &
                    "LEFT JOIN DOORUSER AS DU2 ON U.USERSID=DU2.USERSID) " &
                    "LEFT JOIN DOORS AS D ON DU.DOORNO=D.DOORNO "

            ' Each condition below appends its own trailing "AND ". This prefix is compared
            ' afterwards to tell whether anything was added.
            stTmp = "WHERE "

            ' Each text filter is skipped when its box is empty, and the matching radio button
            ' decides between exact and contains matching.
            If Len(.txtIdm_UI.Text) > 0 Then
                stTmp = stTmp & stMakeLikeCondition("U.IDM", .txtIdm_UI.Text, .rbtnIdm0_UI, 0)
            End If

            If Len(.txtId_UI.Text) > 0 Then
                stTmp = stTmp & stMakeLikeCondition("U.EMPCD", .txtId_UI.Text, .rbtnId0_UI, 0)
            End If

            If Len(.cmbUserName_UI.Text) > 0 Then
                stTmp = stTmp & stMakeLikeCondition("U.EMPNM", .cmbUserName_UI.Text, .rbtnUserName0_UI, 0)
            End If

            If Len(.txtUserKanaName_UI.Text) > 0 Then
                stTmp = stTmp & stMakeLikeCondition("U.EMPKN", .txtUserKanaName_UI.Text, .rbtnUserKanaName0_UI, 0)
            End If

            ' Index 0 of a filter combo means no filter. Other indexes use the item data, not the
            ' display text, as the compared value.
            If .cmbVldFlg_UI.SelectedIndex > 0 Then
                stTmp = stTmp & "VALIDFLG=" & GetItemData(.cmbVldFlg_UI, .cmbVldFlg_UI.SelectedIndex) & " AND "
            End If

            ' The expiry-date filter always compares for equality and has no contains option.
            If Len(.txtExpDate_UI.Text) > 0 Then
                stTmp = stTmp & _
                        "VALIDTERM=" & stSqlStrChk(.txtExpDate_UI.Text, 1) & " AND "
            End If

            If .cmbCertFlg_UI.SelectedIndex > 0 Then
                stTmp = stTmp & "CERTFLG=" & GetItemData(.cmbCertFlg_UI, .cmbCertFlg_UI.SelectedIndex) & " AND "
            End If

            If Len(.txtRemark_UI.Text) > 0 Then
                stTmp = stTmp & stMakeLikeCondition("U.NOTES", .txtRemark_UI.Text, .rbtnRemark0_UI, 0)
            End If

            If .cmbDoorNo_UI.SelectedIndex > 0 Then
                ' Door numbers go through pattern 1, which writes the LIKE literal itself and uses
                ' the other stSqlStrChk mode for the equality case.
                stTmp = stTmp & stMakeLikeCondition("DU2.DOORNO", GetItemData(.cmbDoorNo_UI, .cmbDoorNo_UI.SelectedIndex), .rbtnDoorNo0_UI, 1)
            End If

        End With

        ' Len - 4 strips the final "AND " and keeps the space before it, so ORDER BY stays
        ' separated. For example, "WHERE VALIDFLG=1 AND " becomes "WHERE VALIDFLG=1 ". With no
        ' condition, the bare "WHERE " is dropped entirely.
        If stTmp <> "WHERE " Then
            stTmp = Left$(stTmp, Len(stTmp) - 4)
            stSql = stSql & stTmp
        End If

        ' Sorting by USERSID first keeps each user's rows adjacent, which subGetUsersList relies
        ' on to merge them into one grid row.
        stSql = stSql & "ORDER BY U.USERSID,U.IDM,DU.DOORNO"

        stGetSearchCondition_UI = stSql

    End Function

    ''' <summary>
    ''' Returns one condition ending in "AND ". A checked radio button gives an exact match. An
    ''' unchecked one gives a contains match with * wildcards on both sides, e.g. text AB on U.EMPNM
    ''' is compared LIKE against *AB*. subClear_UI checks these buttons, so exact match is the
    ''' default.
    ''' </summary>
    Private Function stMakeLikeCondition(ByRef stColmun As String, ByRef stTxt As String, ByRef oRbtn As RadioButton, ByVal pattern As Integer) As String

        Dim stRetVal As String = ""

        If pattern = 0 Then
            With oRbtn
                Select Case .Checked
                    Case False
                        stRetVal = stColmun & " LIKE " & stSqlStrChk("*" & stTxt & "*", 1) & " AND "
                    Case True
                        stRetVal = stColmun & "=" & stSqlStrChk(stTxt, 1) & " AND "
                End Select
            End With
        Else
            With oRbtn
                Select Case .Checked
                    Case False
                        stRetVal = stColmun & " LIKE '*" & stTxt & "*' AND "
                    Case True
                        stRetVal = stColmun & "=" & stSqlStrChk(stTxt, 0) & " AND "
                End Select
            End With
        End If

        stMakeLikeCondition = stRetVal

    End Function

    ''' <summary>
    ''' Clears the grid and refills it from stSql, one grid row per user. Consecutive result rows
    ''' with the same USERSID are merged into one row, so the query must be ordered by USERSID.
    ''' </summary>
    Public Sub subGetUsersList(ByRef frm As frmMain,
                    ByRef stSql As String)

        Dim db As DAO.Database
        Dim Rst As DAO.Recordset
        Dim wkUsersID As String

        On Error GoTo ERR_FETCH

        ' The database is opened read-only (third argument True), as this path only reads.
        db = DAODBEngine_definst.Workspaces(0).OpenDatabase(
                                tSysInfo.AppPath & "SecureStorage.mdb",
                                False, True, "MS Access;pwd=YOUR_DB_PASSWORD")
        Rst = db.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

        wkUsersID = ""
        With frm
            ' Setting RowCount to 0 removes every earlier row, including the blank input row,
            ' before refilling.
            .dgv_UI.RowCount = 0
            If Rst.EOF = False Then
                Do Until Rst.EOF
                    ' A change of USERSID starts a new grid row. wkUsersID holds the last USERSID
                    ' seen and starts empty.
                    If wkUsersID <> stChkNull(Rst.Fields("USERSID").Value, 1) Then
                        .dgv_UI.RowCount = .dgv_UI.RowCount + 1
                        .dgv_UI(1, .dgv_UI.RowCount - 1).Value = stChkNull(Rst.Fields("IDM").Value, 1)
                        .dgv_UI(2, .dgv_UI.RowCount - 1).Value = stChkNull(Rst.Fields("EMPNM").Value, 1)
                        .dgv_UI(3, .dgv_UI.RowCount - 1).Value = getDoorNo(stChkNull(Rst.Fields("DOORNO").Value, 1), stChkNull(Rst.Fields("NOTES_DOOR").Value, 1))
                        .dgv_UI(5, .dgv_UI.RowCount - 1).Value = stChkNull(Rst.Fields("EMPCD").Value, 1)
                        .dgv_UI(6, .dgv_UI.RowCount - 1).Value = stChkNull(Rst.Fields("EMPKN").Value, 1)
                        ' Flags are written as Integer to match the combo columns' Integer values.
                        ' CInt raises an error on a Null flag, which sends control to ERR_FETCH.
                        .dgv_UI(7, .dgv_UI.RowCount - 1).Value = CInt(Rst.Fields("VALIDFLG").Value)
                        .dgv_UI(8, .dgv_UI.RowCount - 1).Value = stChkNull(Rst.Fields("VALIDTERM").Value, 1)
                        .dgv_UI(9, .dgv_UI.RowCount - 1).Value = CInt(Rst.Fields("CERTFLG").Value)
                        .dgv_UI(10, .dgv_UI.RowCount - 1).Value = stChkNull(Rst.Fields("NOTES_USER").Value, 1)
                        ' Column 11 keeps USERSID for later UPDATE statements. Column 14 keeps the
                        ' raw door numbers beside the display text in column 3.
                        .dgv_UI(11, .dgv_UI.RowCount - 1).Value = stChkNull(Rst.Fields("USERSID").Value, 1)
                        .dgv_UI(14, .dgv_UI.RowCount - 1).Value = stChkNull(Rst.Fields("DOORNO").Value, 1)
                        ' The key cell is locked on loaded rows: column 1 in the card-value-only
                        ' modes, column 5 otherwise, plus column 1 when SSFCFlg is 1.
                        ' bReadPasoriCheck reads these flags to refuse a card read into an
                        ' existing row.
                        Select Case tSysInfo.DataType
                            Case DataType.dtIDmOnly,
                                    DataType.dtUIDOnly
                                .dgv_UI(1, .dgv_UI.RowCount - 1).ReadOnly = True
                            Case Else
                                .dgv_UI(5, .dgv_UI.RowCount - 1).ReadOnly = True
                                If tSysInfo.SSFCFlg = 1 Then
                                    .dgv_UI(1, .dgv_UI.RowCount - 1).ReadOnly = True
                                End If
                        End Select
                    Else
                        ' A repeated USERSID appends the next door after "/". For example, a user
                        ' linked to doors 1 and 3 ends with "1/3" in column 14.
                        .dgv_UI(3, .dgv_UI.RowCount - 1).Value =
                                                        .dgv_UI(3, .dgv_UI.RowCount - 1).Value & "/" &
                                                        getDoorNo(stChkNull(Rst.Fields("DOORNO").Value, 1), stChkNull(Rst.Fields("NOTES_DOOR").Value, 1))
                        .dgv_UI(14, .dgv_UI.RowCount - 1).Value =
                                                        .dgv_UI(14, .dgv_UI.RowCount - 1).Value & "/" &
                                                        stChkNull(Rst.Fields("DOORNO").Value, 1)
                    End If
                    wkUsersID = stChkNull(Rst.Fields("USERSID").Value, 1)
                    Rst.MoveNext()
                Loop

                ' A trailing blank row with both flags 0 is left for entering a new user.
                .dgv_UI.RowCount = .dgv_UI.RowCount + 1
                .dgv_UI(7, .dgv_UI.RowCount - 1).Value = 0
                .dgv_UI(9, .dgv_UI.RowCount - 1).Value = 0

                ' isSearch_UI becomes True only when something was found; subClear_UI sets it back
                ' to False.
                isSearch_UI = True
            Else
                ' With no match, the grid keeps a single blank input row with both flags 0.
                .dgv_UI.RowCount = 1
                .dgv_UI(7, .dgv_UI.RowCount - 1).Value = 0
                .dgv_UI(9, .dgv_UI.RowCount - 1).Value = 0
                MsgBox("検索条件に合致する情報はありませんでした。",
                        MsgBoxStyle.Exclamation,
                        My.Application.Info.Title)
            End If
        End With

        ' The normal path closes the recordset before its database.
        Rst.Close()
        Rst = Nothing
        db.Close()
        db = Nothing

        Exit Sub

' Any error, including a failed open or query, shows a message and closes whichever DAO object was
' opened. The grid may already be partly filled at that point.
ERR_FETCH:

        MsgBox("ユーザー情報の検索に失敗しました。",
                MsgBoxStyle.Exclamation,
                My.Application.Info.Title)

        If IsNothing(Rst) = False Then
            Rst.Close()
            Rst = Nothing
        End If
        If IsNothing(db) = False Then
            db.Close()
            db = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Resets every search control to empty or index 0 and selects the exact-match radio buttons.
    ''' It leaves the grid with one blank row whose flag cells are 0 and marks the tab as not
    ''' searched.
    ''' </summary>
    Public Sub subClear_UI(ByRef frm As frmMain)

        With frm
            .txtIdm_UI.Text = ""
            .cmbUserName_UI.SelectedIndex = 0
            .cmbDoorNo_UI.SelectedIndex = 0
            .txtId_UI.Text = ""
            .txtUserKanaName_UI.Text = ""
            .cmbVldFlg_UI.SelectedIndex = 0
            .txtExpDate_UI.Text = ""
            .cmbCertFlg_UI.SelectedIndex = 0
            .txtRemark_UI.Text = ""
            .rbtnIdm0_UI.Checked = True
            .rbtnUserName0_UI.Checked = True
            .rbtnDoorNo0_UI.Checked = True
            .rbtnRemark0_UI.Checked = True
            .rbtnUserKanaName0_UI.Checked = True
            .rbtnId0_UI.Checked = True

            ' Dropping to 0 first discards all rows, so the row created by setting 1 is new and
            ' empty rather than a leftover holding old values.
            .dgv_UI.RowCount = 0
            .dgv_UI.RowCount = 1
            .dgv_UI(7, .dgv_UI.RowCount - 1).Value = 0
            .dgv_UI(9, .dgv_UI.RowCount - 1).Value = 0
        End With

        isSearch_UI = False

    End Sub

    ''' <summary>
    ''' Writes grid rows marked "I" (INSERT) or "U" (UPDATE) in column 12 inside one DAO transaction
    ''' and returns True on success. On any error it rolls back and returns the default False.
    ''' </summary>
    Public Function bUpdate_UI(ByRef frm As frmMain) As Boolean

        Dim bRet As Boolean = False
        Dim i As Integer
        Dim j As Integer
        Dim wkst As String
        Dim stSql As String
        Dim db As DAO.Database
        Dim ws As DAO.Workspace
        Dim col As Integer

        Dim bTransFlg As Boolean = False
        On Error GoTo ERR_UPD

        ' The transaction belongs to the workspace, so db is opened through ws for BeginTrans,
        ' CommitTrans and Rollback to cover its Execute calls. bTransFlg tells the error path
        ' whether a rollback is needed.
        ws = DAODBEngine_definst.Workspaces(0)
        db = ws.OpenDatabase(
                        tSysInfo.AppPath & "SecureStorage.mdb",
                        False, False, "MS Access;pwd=YOUR_DB_PASSWORD")
        ws.BeginTrans()
        bTransFlg = True

        With frm

            For i = 0 To .dgv_UI.RowCount - 1
                ' Rows with any other marker, including the blank input row, are skipped.
                Select Case .dgv_UI(12, i).Value
                    Case "I"
                        wkst = .dgv_UI(1, i).Value
                        ' Column 13 goes into ENCRYPTID. When SSFCFlg is on, that column holds the
                        ' card slices that subReadPasori_UI filled.
                        stSql = "INSERT INTO USERS(" &
                                        "IDM,EMPCD,ENCRYPTID,EMPNM,EMPKN,VALIDFLG,VALIDTERM,CERTFLG,NOTES" &
                                   ") VALUES (" &
                                        stSqlStrChk(wkst, 1) & "," &
                                        stSqlStrChk(.dgv_UI(5, i).Value, 1) & "," &
                                        stSqlStrChk(.dgv_UI(13, i).Value, 1) & "," &
                                        stSqlStrChk(.dgv_UI(2, i).Value, 1) & "," &
                                        stSqlStrChk(.dgv_UI(6, i).Value, 1) & "," &
                                        stSqlStrChk(.dgv_UI(7, i).Value, 0) & "," &
                                        stSqlStrChk(.dgv_UI(8, i).Value, 1) & "," &
                                        stSqlStrChk(.dgv_UI(9, i).Value, 0) & "," &
                                        stSqlStrChk(.dgv_UI(10, i).Value, 1) & ")"
                        db.Execute(stSql)

                        ' After the insert, the row's key cell is locked just as subGetUsersList
                        ' locks loaded rows. The new USERSID is then looked up by IDm and ID into
                        ' column 11, so later edits of this row update by USERSID.
                        Select Case tSysInfo.DataType
                            Case DataType.dtIDmOnly,
                                    DataType.dtUIDOnly
                                col = 1
                            Case Else
                                col = 5
                        End Select
                        .dgv_UI(col, i).ReadOnly = True
                        .dgv_UI(11, i).Value = stGetUsersID(wkst,
                                                            .dgv_UI(5, i).Value)
                    Case "U"
                        ' The mode decides which key is left out of SET. Card-value-only modes
                        ' keep IDM, ID modes keep EMPCD, and with SSFCFlg on both IDM and EMPCD
                        ' stay unchanged, matching the cells locked on loaded rows.
                        Select Case tSysInfo.DataType
                            Case DataType.dtIDmOnly,
                                       DataType.dtUIDOnly
                                wkst = .dgv_UI(1, i).Value
                                stSql = "UPDATE USERS SET " &
                                                "EMPCD=" & stSqlStrChk(.dgv_UI(5, i).Value, 1) &
                                                ",ENCRYPTID=" & stSqlStrChk(.dgv_UI(13, i).Value, 1) &
                                                ",EMPNM=" & stSqlStrChk(.dgv_UI(2, i).Value, 1) &
                                                ",EMPKN=" & stSqlStrChk(.dgv_UI(6, i).Value, 1) &
                                                ",VALIDFLG=" & stSqlStrChk(.dgv_UI(7, i).Value, 0) &
                                                ",VALIDTERM=" & stSqlStrChk(.dgv_UI(8, i).Value, 1) &
                                                ",CERTFLG=" & stSqlStrChk(.dgv_UI(9, i).Value, 0) &
                                                ",NOTES=" & stSqlStrChk(.dgv_UI(10, i).Value, 1) &
                                        " WHERE USERSID=" & stSqlStrChk(.dgv_UI(11, i).Value, 0)
                            Case Else
                                If tSysInfo.SSFCFlg = False Then
                                    wkst = .dgv_UI(5, i).Value
                                    stSql = "UPDATE USERS SET " &
                                                    "IDM=" & stSqlStrChk(.dgv_UI(1, i).Value, 1) &
                                                    ",ENCRYPTID=" & stSqlStrChk(.dgv_UI(13, i).Value, 1) &
                                                    ",EMPNM=" & stSqlStrChk(.dgv_UI(2, i).Value, 1) &
                                                    ",EMPKN=" & stSqlStrChk(.dgv_UI(6, i).Value, 1) &
                                                    ",VALIDFLG=" & stSqlStrChk(.dgv_UI(7, i).Value, 0) &
                                                    ",VALIDTERM=" & stSqlStrChk(.dgv_UI(8, i).Value, 1) &
                                                    ",CERTFLG=" & stSqlStrChk(.dgv_UI(9, i).Value, 0) &
                                                    ",NOTES=" & stSqlStrChk(.dgv_UI(10, i).Value, 1) &
                                            " WHERE USERSID=" & stSqlStrChk(.dgv_UI(11, i).Value, 0)
                                Else
                                    stSql = "UPDATE USERS SET " &
                                                    "ENCRYPTID=" & stSqlStrChk(.dgv_UI(13, i).Value, 1) &
                                                    ",EMPNM=" & stSqlStrChk(.dgv_UI(2, i).Value, 1) &
                                                    ",EMPKN=" & stSqlStrChk(.dgv_UI(6, i).Value, 1) &
                                                    ",VALIDFLG=" & stSqlStrChk(.dgv_UI(7, i).Value, 0) &
                                                    ",VALIDTERM=" & stSqlStrChk(.dgv_UI(8, i).Value, 1) &
                                                    ",CERTFLG=" & stSqlStrChk(.dgv_UI(9, i).Value, 0) &
                                                    ",NOTES=" & stSqlStrChk(.dgv_UI(10, i).Value, 1) &
                                            " WHERE USERSID=" & stSqlStrChk(.dgv_UI(11, i).Value, 0)
                                End If
                        End Select
                        db.Execute(stSql)
                End Select
            Next

        End With
        ' The commit happens before the markers are cleared, so if anything fails the rows stay
        ' marked and a later save retries them.
        ws.CommitTrans()

        db.Close()
        db = Nothing
        ws.Close()
        ws = Nothing

        ' A second pass clears each marker and logs the row's key: column 1 in the card-value-only
        ' modes, column 5 otherwise.
        With frm
            For j = 0 To .dgv_UI.RowCount - 1
                If .dgv_UI(12, j).Value = "I" Then
                    .dgv_UI(12, j).Value = ""
                    Select Case tSysInfo.DataType
                        Case DataType.dtIDmOnly
                            Call subOutputLog(strIDMUID & "：" & .dgv_UI(1, j).Value & "を登録しました。",
                                               LogMode.lgSuccesso)
                        Case DataType.dtUIDOnly
                            Call subOutputLog(strIDMUID & "：" & .dgv_UI(1, j).Value & "を登録しました。",
                                               LogMode.lgSuccesso)
                        Case Else
                            Call subOutputLog(strID & "：" & .dgv_UI(5, j).Value & "を登録しました。",
                                               LogMode.lgSuccesso)
                    End Select
                End If
                If .dgv_UI(12, j).Value = "U" Then
                    .dgv_UI(12, j).Value = ""
                    Select Case tSysInfo.DataType
                        Case DataType.dtIDmOnly
                            Call subOutputLog(strIDMUID & "：" & .dgv_UI(1, j).Value & "を修正しました。",
                                               LogMode.lgSuccesso)
                        Case DataType.dtUIDOnly
                            Call subOutputLog(strIDMUID & "：" & .dgv_UI(1, j).Value & "を修正しました。",
                                               LogMode.lgSuccesso)
                        Case Else
                            Call subOutputLog(strID & "：" & .dgv_UI(5, j).Value & "を修正しました。",
                                               LogMode.lgSuccesso)
                    End Select
                End If
            Next
        End With

        Return True

' Reached only through On Error, since Return True above skips it. No result is assigned here, so
' the function returns False.
ERR_UPD:

        If IsNothing(db) = False Then
            db.Close()
            db = Nothing
        End If
        If IsNothing(ws) = False Then
            If bTransFlg = True Then ws.Rollback()
            ws.Close()
            ws = Nothing
        End If

    End Function

    ''' <summary>
    ''' Validates only rows marked "I", in grid order, and stops at the first problem with a message
    ''' naming the one-based row and a False result. True means every new row has its key fields, is
    ''' not already in USERS, and does not repeat another grid row.
    ''' </summary>
    Public Function bInputChk_UI(ByVal frm As frmMain) As Boolean

        Dim bRet As Boolean = False
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim stSql As String
        Dim db As DAO.Database
        Dim rs As DAO.Recordset

        ' A read-only connection serves the existence counts below.
        db = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb",
                                                            False, True, "MS Access;pwd=YOUR_DB_PASSWORD")

        With frm

            For i = 0 To .dgv_UI.RowCount - 1

                If .dgv_UI(12, i).Value = "I" Then

                    ' Required fields depend on the mode: column 1 for the card-value-only modes,
                    ' column 5 for ID modes, and both when SSFCFlg is on.
                    Select Case tSysInfo.DataType
                        Case DataType.dtIDmOnly
                            If Len(.dgv_UI(1, i).Value) = 0 Then
                                MsgBox(i + 1 & "行目：IDmを入力してください。",
                                        MsgBoxStyle.Exclamation,
                                        My.Application.Info.Title)
                                Exit Function
                            End If
                        Case DataType.dtUIDOnly
                            If Len(.dgv_UI(1, i).Value) = 0 Then
                                MsgBox(i + 1 & "行目：UIDを入力してください。",
                                        MsgBoxStyle.Exclamation,
                                        My.Application.Info.Title)
                                Exit Function
                            End If
                        Case Else
                            If tSysInfo.SSFCFlg = False Then
                                If Len(.dgv_UI(5, i).Value) = 0 Then
                                    MsgBox(i + 1 & "行目：IDを入力してください。",
                                            MsgBoxStyle.Exclamation,
                                            My.Application.Info.Title)
                                    Exit Function
                                End If
                            Else
                                If Len(.dgv_UI(1, i).Value) = 0 Then
                                    MsgBox(i + 1 & "行目：IDmを入力してください。",
                                            MsgBoxStyle.Exclamation,
                                            My.Application.Info.Title)
                                    Exit Function
                                End If
                                If Len(.dgv_UI(5, i).Value) = 0 Then
                                    MsgBox(i + 1 & "行目：IDを入力してください。",
                                            MsgBoxStyle.Exclamation,
                                            My.Application.Info.Title)
                                    Exit Function
                                End If
                            End If
                    End Select

                    ' The row's key is checked for existence in USERS. With SSFCFlg on, a match
                    ' needs both IDM and EMPCD, so a known IDm paired with a new ID passes.
                    Select Case tSysInfo.DataType
                        Case DataType.dtIDmOnly,
                                DataType.dtUIDOnly

                            stSql = "SELECT COUNT(*) AS CNT FROM USERS WHERE IDM=" &
                                        stSqlStrChk(.dgv_UI(1, i).Value, 1)

                            rs = db.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)
                            If rs.EOF = False Then
                                If CInt(rs.Fields("CNT").Value) > 0 Then
                                    MsgBox(i + 1 & "行目：既に登録されているIDmです。",
                                            MsgBoxStyle.Exclamation,
                                            My.Application.Info.Title)
                                    Exit Function
                                End If
                            End If
                            rs.Close()
                            rs = Nothing
                        Case Else
                            If tSysInfo.SSFCFlg = False Then
                                stSql = "SELECT COUNT(*) AS CNT FROM USERS WHERE EMPCD=" &
                                            stSqlStrChk(.dgv_UI(5, i).Value, 1)

                                rs = db.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)
                                If rs.EOF = False Then
                                    If CInt(rs.Fields("CNT").Value) > 0 Then
                                        MsgBox(i + 1 & "行目：既に登録されているIDです。",
                                                MsgBoxStyle.Exclamation,
                                                My.Application.Info.Title)
                                        Exit Function
                                    End If
                                End If
                                rs.Close()
                                rs = Nothing
                            Else
                                stSql = "SELECT COUNT(*) AS CNT FROM USERS WHERE IDM=" &
                                            stSqlStrChk(.dgv_UI(1, i).Value, 1) &
                                            " AND EMPCD=" & stSqlStrChk(.dgv_UI(5, i).Value, 1)

                                rs = db.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

                                If rs.EOF = False Then
                                    If CInt(rs.Fields("CNT").Value) > 0 Then
                                        MsgBox(i + 1 & "行目：既に登録されているIDmとIDです。",
                                                MsgBoxStyle.Exclamation,
                                                My.Application.Info.Title)
                                        Exit Function
                                    End If
                                End If
                                rs.Close()
                                rs = Nothing
                                ' With SSFCFlg on, a new row must also carry the column 13 value
                                ' that subReadPasori_UI fills.
                                If Len(.dgv_UI(13, i).Value) = 0 Then
                                    MsgBox(i + 1 & "行目：IDmまたはIDが変更されたか、カード情報の読込みが行われていません。",
                                            MsgBoxStyle.Exclamation,
                                            My.Application.Info.Title)
                                    Exit Function
                                End If
                            End If
                    End Select

                    ' The in-grid duplicate check compares row i with every other row, marked or
                    ' not, loaded users included. For example, two new rows both holding ID 100
                    ' fail at the first of them.
                    Select Case tSysInfo.DataType
                        Case DataType.dtIDmOnly,
                                DataType.dtUIDOnly

                            For j = 0 To .dgv_UI.RowCount - 1
                                If i <> j Then
                                    If .dgv_UI(1, i).Value = .dgv_UI(1, j).Value Then
                                        MsgBox(i + 1 & "行目：IDmが重複しています。",
                                                MsgBoxStyle.Exclamation,
                                                My.Application.Info.Title)
                                        Exit Function
                                    End If
                                End If
                            Next
                        Case Else
                            If tSysInfo.SSFCFlg = False Then
                                For k = 0 To .dgv_UI.RowCount - 1
                                    If i <> k Then
                                        If .dgv_UI(5, i).Value = .dgv_UI(5, k).Value Then
                                            MsgBox(i + 1 & "行目：IDが重複しています。",
                                                    MsgBoxStyle.Exclamation,
                                                    My.Application.Info.Title)
                                            Exit Function
                                        End If
                                    End If
                                Next
                            Else
                                ' With SSFCFlg on, only rows equal in both column 1 and column 5
                                ' count as duplicates.
                                For m = 0 To .dgv_UI.RowCount - 1
                                    If i <> m Then
                                        If .dgv_UI(1, i).Value = .dgv_UI(1, m).Value And
                                                    .dgv_UI(5, i).Value = .dgv_UI(5, m).Value Then
                                            MsgBox(i + 1 & "行目：IDmとIDが重複しています。",
                                                    MsgBoxStyle.Exclamation,
                                                    My.Application.Info.Title)
                                            Exit Function
                                        End If
                                    End If
                                Next
                            End If
                    End Select
                End If
            Next

        End With

        db.Close()
        db = Nothing

        ' Reached only when no new row failed a check.
        bInputChk_UI = True

    End Function

    ''' <summary>
    ''' Deletes one user found by idm, id or both, according to the mode. The DOORUSER links are
    ''' removed before the USERS row, in one transaction. Returns True on commit and False after a
    ''' rollback.
    ''' </summary>
    Public Function bDelete_UI(ByVal idm As String,
                               ByVal id As String) As Boolean

        Dim bRet As Boolean = False
        Dim stSql As String
        Dim db As DAO.Database
        Dim rs As DAO.Recordset
        Dim ws As DAO.Workspace
        Dim usersid As String = ""

        Dim bTransFlg As Boolean = False
        On Error GoTo ERR_UPD

        ws = DAODBEngine_definst.Workspaces(0)
        db = ws.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb",
                                False, False, "MS Access;pwd=YOUR_DB_PASSWORD")
        ws.BeginTrans()
        bTransFlg = True

        Select Case tSysInfo.DataType
            Case DataType.dtIDmOnly,
                    DataType.dtUIDOnly
                stSql = "SELECT USERSID FROM USERS WHERE IDM=" &
                                   stSqlStrChk(idm, 1)
            Case Else
                If tSysInfo.SSFCFlg = False Then
                    stSql = "SELECT USERSID FROM USERS WHERE EMPCD=" &
                                        stSqlStrChk(id, 1)
                Else
                    stSql = "SELECT USERSID FROM USERS WHERE IDM=" &
                                        stSqlStrChk(idm, 1) &
                            " AND EMPCD=" & stSqlStrChk(id, 1)
                End If
        End Select

        ' Only the first matching USERSID is used.
        rs = db.OpenRecordset(stSql)

        If rs.EOF = False Then
            usersid = rs.Fields("USERSID").Value
        End If

        rs.Close()
        rs = Nothing

        ' If no user matched, usersid stays empty, the DELETE text ends in "USERSID=" with no
        ' value, and the resulting error takes the ERR_UPD path. Links go first, so no DOORUSER
        ' row is left naming a removed user.
        stSql = "DELETE FROM DOORUSER WHERE USERSID=" & usersid

        db.Execute(stSql)

        stSql = "DELETE FROM USERS WHERE USERSID=" & usersid
        db.Execute(stSql)

        ws.CommitTrans()

        db.Close()
        db = Nothing
        ws.Close()
        ws = Nothing

        Return True

ERR_UPD:

        If IsNothing(db) = False Then
            db.Close()
            db = Nothing
        End If
        If IsNothing(ws) = False Then
            If bTransFlg = True Then ws.Rollback()
            ws.Close()
            ws = Nothing
        End If

    End Function

    ''' <summary>
    ''' Exports the current search result to an Excel file the user chooses, driving Excel through
    ''' late-bound COM. The query comes from stGetSearchCondition_UI, so the file follows the grid's
    ''' filters but has one line per user–door pair instead of merged rows.
    ''' </summary>
    Public Sub subOutputExcel_UI(ByVal frm As frmMain)

        Dim xls As Object
        Dim sht As Object
        Dim wbk As Object
        Dim stFileName As String
        Dim stSql As String
        Dim rec As DAO.Recordset = Nothing
        Dim db As DAO.Database = Nothing
        Dim objDLG As SaveFileDialog
        Dim stVer As Object

        objDLG = New SaveFileDialog
        objDLG.InitialDirectory = "C:\"
        objDLG.Filter = "Excelファイル|*.xls;*.xlsx|すべて|*.*"
        objDLG.Title = "保存先のファイルを選択してください"

        If objDLG.ShowDialog() = DialogResult.OK Then

            Try
                ' Excel runs hidden. Every COM object taken from it is released in Finally so the
                ' process can end.
                xls = CreateObject("Excel.Application")
                xls.visible = False
                wbk = xls.Workbooks.add()
                sht = xls.sheets(1)

                stFileName = objDLG.FileName

                stSql = stGetSearchCondition_UI(frm)

                db = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb",
                                                                False, True, "MS Access;pwd=YOUR_DB_PASSWORD")
                rec = db.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

                Call subSetValueForExcel(sht, rec)

                ' Alerts are turned off so SaveAs replaces an existing file without prompting.
                xls.DisplayAlerts = False

                stVer = xls.Version

                ' For the two listed version strings, SaveAs gets an explicit file-format code;
                ' other versions save in their default format.
                If stVer = "12.0" OrElse
                    stVer = "14.0" Then
                    wbk.SaveAs(stFileName, 56)
                Else
                    wbk.SaveAs(stFileName)
                End If

                MsgBox("Excel書き出しが完了しました。",
                        MsgBoxStyle.Information,
                        My.Application.Info.Title)

            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                ' Release runs from sheet to workbook to application. The workbook closes without
                ' saving again, and Quit ends Excel before its object is released.
                If IsNothing(sht) = False Then
                    subReleaseComObject(sht)
                    sht = Nothing
                End If

                If IsNothing(wbk) = False Then
                    wbk.Close(False)
                    subReleaseComObject(wbk)
                    wbk = Nothing
                End If

                If IsNothing(xls) = False Then
                    xls.Quit()
                    subReleaseComObject(xls)
                    xls = Nothing
                End If

                If IsNothing(rec) = False Then
                    rec.Close()
                    rec = Nothing
                End If

                If IsNothing(db) = False Then
                    db.Close()
                    db = Nothing
                End If

                ' A full collection frees any leftover runtime wrappers around Excel objects,
                ' including ones created implicitly by the late-bound calls.
                GC.Collect(2)

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Writes a header row and one bordered row per record into columns A to O, releasing each
    ''' Range, Border and Cell object right after use. Reading starts at the recordset's current
    ''' position and runs until EOF.
    ''' </summary>
    Private Sub subSetValueForExcel(ByRef objSheets As Object,
                                    ByRef oRec As DAO.Recordset)

        Dim lngRowCount As Integer
        Dim Range As Object
        Dim Cell As Object
        Dim Border As Object

        With objSheets

            ' Formatting all of A:O as text keeps digit strings such as card values and codes as
            ' typed, so Excel does not turn them into numbers or drop leading zeros.
            Range = .Range("A:O")
            Range.NumberFormatLocal = "@"
            subReleaseComObject(Range)
            Range = Nothing

            ' The same five border settings are applied to the header range here and to each data
            ' row in the loop below.
            Range = .Range("A1:O1")
            Border = Range.Borders(8)
            Border.LineStyle = 1
            subReleaseComObject(Border)
            Border = Nothing
            Border = Range.Borders(7)
            Border.LineStyle = 1
            subReleaseComObject(Border)
            Border = Nothing
            Border = Range.Borders(9)
            Border.LineStyle = 1
            subReleaseComObject(Border)
            Border = Nothing
            Border = Range.Borders(10)
            Border.LineStyle = 1
            subReleaseComObject(Border)
            Border = Nothing
            Border = Range.Borders(11)
            Border.LineStyle = 1
            subReleaseComObject(Border)
            Border = Nothing
            subReleaseComObject(Range)
            Range = Nothing

            Cell = .Cells(1, 1)
            Cell.value = strIDMUID
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 2)
            Cell.value = "氏名"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 3)
            Cell.value = strID
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 4)
            Cell.value = "氏名カナ"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 5)
            Cell.value = "有無効フラグ"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 6)
            Cell.value = "カード有効期間"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 7)
            Cell.value = "認証フラグ"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 8)
            Cell.value = "利用者備考"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 9)
            Cell.value = "扉番号"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 10)
            Cell.value = "扉備考"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 11)
            Cell.value = "企業コード"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 12)
            Cell.value = "基板番号"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 13)
            Cell.value = "シリアルNo"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 14)
            Cell.value = "ロットNo"
            subReleaseComObject(Cell)
            Cell = Nothing

            Cell = .Cells(1, 15)
            Cell.value = "R/Wタイプ"
            subReleaseComObject(Cell)
            Cell = Nothing

            ' Data starts on row 2 under the headers, and the column order here must match the 15
            ' header cells above.
            lngRowCount = 2
            Do Until oRec.EOF = True

                Range = .Range("A" & lngRowCount & ":O" & lngRowCount)
                Border = Range.Borders(8)
                Border.LineStyle = 1
                subReleaseComObject(Border)
                Border = Nothing
                Border = Range.Borders(7)
                Border.LineStyle = 1
                subReleaseComObject(Border)
                Border = Nothing
                Border = Range.Borders(9)
                Border.LineStyle = 1
                subReleaseComObject(Border)
                Border = Nothing
                Border = Range.Borders(10)
                Border.LineStyle = 1
                subReleaseComObject(Border)
                Border = Nothing
                Border = Range.Borders(11)
                Border.LineStyle = 1
                subReleaseComObject(Border)
                Border = Nothing
                subReleaseComObject(Range)
                Range = Nothing

                Cell = .Cells(lngRowCount, 1)
                Cell.value = stChkNull(oRec.Fields("IDM").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 2)
                Cell.value = stChkNull(oRec.Fields("EMPNM").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 3)
                Cell.value = stChkNull(oRec.Fields("EMPCD").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 4)
                Cell.value = stChkNull(oRec.Fields("EMPKN").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 5)
                ' Flag and door-type codes are turned into display text by helper functions. The
                ' other fields are written as stored, with Nulls passed through stChkNull.
                Cell.value = stGetValidFlgCodeData(stChkNull(oRec.Fields("VALIDFLG").Value, 1))
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 6)
                Cell.value = stChkNull(oRec.Fields("VALIDTERM").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 7)
                Cell.value = stGetCertFlgCodeData(stChkNull(oRec.Fields("CERTFLG").Value, 1))
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 8)
                Cell.value = stChkNull(oRec.Fields("NOTES_USER").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 9)
                Cell.value = stChkNull(oRec.Fields("DOORNO").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 10)
                Cell.value = stChkNull(oRec.Fields("NOTES_DOOR").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 11)
                Cell.value = stChkNull(oRec.Fields("COMPANYCODE").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 12)
                Cell.value = stChkNull(oRec.Fields("BOARDNO").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 13)
                Cell.value = stChkNull(oRec.Fields("SERIALNO").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 14)
                Cell.value = stChkNull(oRec.Fields("LOTNO").Value, 1)
                subReleaseComObject(Cell)
                Cell = Nothing

                Cell = .Cells(lngRowCount, 15)
                Cell.value = stGetDoorTypeCodeData(stChkNull(oRec.Fields("DOORTYPE").Value, 1))
                subReleaseComObject(Cell)
                Cell = Nothing

                lngRowCount = lngRowCount + 1
                oRec.MoveNext()

            Loop
        End With

    End Sub

    ''' <summary>
    ''' Reads a card into the grid's current row. With SSFCFlg off, only the card value goes into
    ''' column 1. With it on, column 1 gets the card value, column 5 the ID taken from the decrypted
    ''' data blocks, and column 13 the matching raw slices, which bUpdate_UI stores as ENCRYPTID.
    ''' </summary>
    Public Sub subReadPasori_UI(ByVal frm As frmMain)

        Dim i As Short
        Dim ret As Integer
        Dim data() As String
        Dim stHex As String
        Dim stFunc As String
        Dim stIDmUid As String
        Dim stWk() As String
        Dim si As String

        ' Guards against a missing current row first, then against rows that must not be
        ' overwritten by a read.
        If frm.dgv_UI.CurrentCell.RowIndex < 0 Then
            Exit Sub
        End If

        If bReadPasoriCheck(frm) = False Then
            Exit Sub
        End If

        ' With SSFCFlg off, the card value is read by the method that the current DataType
        ' selects.
        If tSysInfo.SSFCFlg = False Then

            ' cIDmを読み込む
            stIDmUid = stGetCardIDmUid(tSysInfo.DataType)
            If Len(stIDmUid) = 0 Then
                MsgBox("カード情報の取得に失敗しました。")
                Exit Sub
            End If

            ' 画面表示
            frm.dgv_UI(1, frm.dgv_UI.CurrentCell.RowIndex).Value = stIDmUid

        Else

            'カードを読み込む
            stWk = arrayGetSSFCInfo(frm)
            ' An empty first element means the read failed. Otherwise element 0 is the card value
            ' passed first to SSFCDecrypt, element 2 is the first data block, and elements 3
            ' onward are the remaining blocks.
            If Len(stWk(0)) = 0 Then
                MsgBox("カード情報の取得に失敗しました。")
                Exit Sub
            End If

            si = ""
            ' data has one slot per read block: slot 0 comes from element 2, and slots 1 to
            ' ReadBlock-1 come from the later blocks.
            ReDim data(tSSFCInfo.ReadBlock - 1)

            ' Joins elements 3 through ReadBlock+1 so the remaining blocks are decrypted in one
            ' call. For example, ReadBlock 3 joins elements 3 and 4.
            For i = 2 To tSSFCInfo.ReadBlock
                'データを連結
                si = si & stWk(i + 1)
            Next

            'IDを取得する
            ChDir(tSysInfo.AppPath)

            'IDmの取得
            data(0) = New [String](" "c, 32)

            ' IDmを復号化
            ret = SSFCDecrypt(stWk(0), 16, stWk(2), data(0))
            ' The output string is pre-sized to 32 characters, two per byte of the 16-byte input.
            ' Any non-zero return stops the read before the grid is touched.
            If ret <> 0 Then
                MsgBox("IDの復号化に失敗しました。", MsgBoxStyle.Exclamation,
                        My.Application.Info.Title)
                Exit Sub
            End If
            '配列に取り込んだデータを格納
            stHex = New [String](" "c, 32 * (tSSFCInfo.ReadBlock - 1))
            ' The remaining blocks are decrypted together, 16 bytes each, into a buffer of 32
            ' characters per block.
            ret = SSFCDecrypt(stWk(0), 16 * (tSSFCInfo.ReadBlock - 1), si, stHex)
            If ret <> 0 Then
                MsgBox("IDの復号化に失敗しました。", MsgBoxStyle.Exclamation,
                        My.Application.Info.Title)
                Exit Sub
            End If
            ' Splits the result back into 32-character blocks. For example, with ReadBlock 3,
            ' data(1) gets characters 1–32 and data(2) gets characters 33–64.
            For i = 2 To tSSFCInfo.ReadBlock
                data(i - 1) = Mid$(stHex, ((i - 2) * 32) + 1, 32)
            Next

            'データを切出し
            stFunc = ""
            stIDmUid = ""
            ' From each block, ShiftByte bytes are skipped and ReadByte bytes kept, at two hex
            ' characters per byte. For example, ShiftByte 2 and ReadByte 4 take 8 characters
            ' starting at position 5. The same slice is cut from the decrypted data for the ID and
            ' from the raw block for column 13.
            For i = 0 To tSSFCInfo.ReadBlock - 1
                stFunc = stFunc &
                            Mid$(data(i), (tSSFCInfo.ShiftByte(i) * 2) + 1,
                                    (tSSFCInfo.ReadByte(i) * 2))
                stIDmUid = stIDmUid &
                            Mid$(stWk(i + 2), (tSSFCInfo.ShiftByte(i) * 2) + 1,
                                    (tSSFCInfo.ReadByte(i) * 2))
            Next
            ' Lowercasing first lets Replace drop every "ff" in either case before the text is
            ' passed to stAscToChr.
            stFunc = Replace(StrConv(stFunc, VbStrConv.Lowercase), "ff", "")

            ' 画面表示
            frm.dgv_UI(1, frm.dgv_UI.CurrentCell.RowIndex).Value = stWk(0)
            frm.dgv_UI(5, frm.dgv_UI.CurrentCell.RowIndex).Value = stAscToChr(stFunc)
            frm.dgv_UI(13, frm.dgv_UI.CurrentCell.RowIndex).Value = stIDmUid
        End If

    End Sub

    ''' <summary>
    ''' Returns True when a card may be read into the current row. For the card-value-only modes,
    ''' and for dtID with SSFCFlg on, a locked key cell marks a row already in the database and the
    ''' read is refused. dtID without SSFCFlg and dtUID always pass, and dtIDm is always refused.
    ''' </summary>
    Private Function bReadPasoriCheck(ByVal frm As frmMain)

        bReadPasoriCheck = False

        Select Case tSysInfo.DataType
            Case DataType.dtIDmOnly
                If frm.dgv_UI(1, frm.dgv_UI.CurrentCell.RowIndex).ReadOnly = True Then
                    MsgBox("IDm運用の場合、既に登録されている行に対して" & vbNewLine &
                            "Pasori読み込みを行うことはできません。",
                            MsgBoxStyle.Exclamation,
                            My.Application.Info.Title)
                    Exit Function
                End If
            Case DataType.dtID
                If tSysInfo.SSFCFlg = False Then
                Else
                    If frm.dgv_UI(5, frm.dgv_UI.CurrentCell.RowIndex).ReadOnly = True Then
                        MsgBox("ID運用かつSSFC対応の場合、既に登録されている行に対して" & vbNewLine &
                                "Pasori読み込みを行うことはできません。",
                                MsgBoxStyle.Exclamation,
                                My.Application.Info.Title)
                        Exit Function
                    End If
                End If
            Case DataType.dtUIDOnly
                If frm.dgv_UI(1, frm.dgv_UI.CurrentCell.RowIndex).ReadOnly = True Then
                    MsgBox("UID運用の場合、既に登録されている行に対して" & vbNewLine &
                            "Pasori読み込みを行うことはできません。",
                            MsgBoxStyle.Exclamation,
                            My.Application.Info.Title)
                    Exit Function
                End If
            Case DataType.dtUID
            Case DataType.dtIDm
                MsgBox("TypeBID運用の場合、Pasori読み込みを行うことはできません。",
                       MsgBoxStyle.Exclamation,
                       My.Application.Info.Title)
                Exit Function
        End Select

        bReadPasoriCheck = True

    End Function

End Module
