''' <summary>
''' Migrates an older installation into the current one: the user picks the old install folder, and
''' on OK the old database's tables, the per-door unlock history CSV files and the old ini settings
''' are copied into the database and ini under tSysInfo.AppPath. btnOK_Click runs bInputChk,
''' bConvertOldMdbToNewMdb, bRegOpenHistory and bSetIniFile in that order and stops at the first one
''' that returns False, so later steps never run after a failure. Each database step has its own DAO
''' transaction, so a failing step rolls back only its own writes and earlier steps stay committed.
''' bRegOpenHistory finds the history files through door numbers in the new database's DOORS table,
''' so it depends on the table copy having run first. A completed conversion and Cancel both finish
''' by writing ConvertFlg=1 to the new ini.
''' </summary>
Friend Class frmConvert

    Private Sub btnReference_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReference.Click
        Dim dlg As New FolderBrowserDialog

        dlg.Description = "フォルダを指定してください。"
        dlg.RootFolder = System.Environment.SpecialFolder.Desktop
        dlg.ShowNewFolderButton = False


        ' The trailing backslash is needed because file names are appended straight to
        ' txtFolderPath.Text; picking C:\Old gives C:\Old\, and later C:\Old\SecureStorage.mdb.
        If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            txtFolderPath.Text = dlg.SelectedPath & "\"
        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim iRCd As Short

        ' On bad input the form stays open and nothing has been read or written yet.
        If bInputChk() = False Then
            Exit Sub
        End If

        '旧ＳＳファイルデータのデータを新しいＳＳファイルに登録
        If bConvertOldMdbToNewMdb() = False Then
            MsgBox("データ移行に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Exit Sub
        End If

        '開錠履歴の移行
        If bRegOpenHistory() = False Then
            ' The table copy is already committed when this step runs, so a failure here or below
            ' leaves the copied tables in place. A retry is possible because the copy clears its
            ' tables, upserts CERTIFICATE, and the history import skips rows it already holds.
            MsgBox("開錠履歴の移行に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Exit Sub
        End If

        'iniファイルの移行
        If bSetIniFile() = False Then
            MsgBox("iniファイルの移行に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Exit Sub
        End If

        'データ移行済みINIファイル設定

        iRCd = iSetIni("SYSTEMINFO", "ConvertFlg", "1", tSysInfo.AppPath & "SecureStorage.ini")

        ' Reached only when all three steps returned True; each failure path above has already
        ' shown its own message and returned without closing the form.
        MsgBox("データ移行が完了しました。", MsgBoxStyle.Information, My.Application.Info.Title)

        Me.Close()

    End Sub

    '概要：データを破棄する（Mdbファイルが新規状態）
    '目的：ＳＳ用Ｍｄｂファイル新規状態にする
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        '旧ファイルバージョンのままとする
        Dim iRCd As Short
        ' Writes the same ConvertFlg value as a completed conversion, so afterwards the ini does
        ' not record which of the two happened; nothing is copied and the new database keeps
        ' whatever it holds.
        iRCd = iSetIni("SYSTEMINFO", "ConvertFlg", "1", tSysInfo.AppPath & "SecureStorage.ini")
        Me.Close()
    End Sub

    Private Function bInputChk() As Boolean
        '機能：入力データチェック
        '引数：なし
        '戻値：True   - 正常
        '      False　- 異常
        '備考：なし

        bInputChk = False

        ' Both failures return False with focus on the path box, so btnOK_Click stops before any
        ' database or ini is opened.
        If Len(txtFolderPath.Text) = 0 Then
            MsgBox("インスト－ルフォルダを入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Call txtFolderPath.Focus()

        ElseIf Dir(txtFolderPath.Text, FileAttribute.Normal) = "" Then
            ' A path chosen with the browse button ends in a backslash, so Dir looks for normal
            ' files inside that folder; an empty result is reported with this message.
            MsgBox("存在しないフォルダが入力されています。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Call txtFolderPath.Focus()

        Else
            bInputChk = True
        End If

    End Function

    '概要：旧SSファイルデータのデータを新しいSSファイルに登録

    Private Function bConvertOldMdbToNewMdb() As Boolean
        ' Tells the error handler whether BeginTrans has run and CommitTrans has not, so Rollback
        ' is issued only while the transaction is open.
        Dim bTransFlg As Boolean = False
        Dim w_oldDB As DAO.Database
        Dim w_oldRS As DAO.Recordset
        Dim w_newDB As DAO.Database

        Dim w_DAODBEngine As DAO.DBEngine
        Dim w_DAOWSpace As DAO.Workspace
        Dim w_SQLStr As String

        ' Every error from here on, including an old database that is missing or cannot be opened,
        ' jumps to DB_MDBOpen_Err; the function then returns its default False, since only the
        ' success path assigns True.
        On Error GoTo DB_MDBOpen_Err

        '旧ＳＳファイルを開く
        w_DAODBEngine = DAODBEngine_definst
        ' Both databases are opened in this one default workspace, so the single BeginTrans and
        ' CommitTrans below cover every write to the new database; the old database is only read.
        w_DAOWSpace = w_DAODBEngine.Workspaces(0)
        ' Precondition: txtFolderPath.Text ends in a backslash, as the browse button leaves it.
        w_oldDB = w_DAOWSpace.OpenDatabase(txtFolderPath.Text & "SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")
        '新ＳＳファイルを開く

        w_newDB = w_DAOWSpace.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")

        w_DAOWSpace.BeginTrans()
        bTransFlg = True

        ' The tables copied below as they are start empty, so a rerun after a later step failed
        ' does not insert their rows twice.
        For Each w_SQLStr In New String() {"CSVWORK", "DOORS", "USERS", "DOORUSER", "USERREGWORK"}
            ' These deletes run inside the transaction, so if any later statement fails they are
            ' undone together with the inserts and the new tables keep their previous rows.
            w_newDB.Execute("DELETE FROM " & w_SQLStr, DAO.RecordsetOptionEnum.dbFailOnError)
        Next

        'CERTIFICATEテーブルのデータ移行
        '旧ＳＳファイルCERTIFICATEテーブルのデータを旧から取得

        w_SQLStr = "SELECT USERID,PASSWD,AUTH,USERNM FROM CERTIFICATE"
        ' CERTIFICATE is not in the cleared list, so a USERID that exists only in the new file
        ' survives the migration, while a USERID found in both takes the old file's PASSWD, AUTH
        ' and USERNM.
        w_oldRS = w_oldDB.OpenRecordset(w_SQLStr, DAO.RecordsetTypeEnum.dbOpenDynaset)

        Dim w_RecExistFlg As Boolean
        Dim w_SQLStr2 As String
        Dim w_newRS2 As DAO.Recordset

        w_SQLStr2 = ""
        w_newRS2 = Nothing
        w_RecExistFlg = False

        Do Until w_oldRS.EOF = True

            'CERTIFICATEテーブルを新規ファイルより検索
            w_SQLStr2 = "SELECT * FROM CERTIFICATE WHERE USERID = " & stSqlStrChk(w_oldRS.Fields("USERID").Value, 1)
            ' One lookup per old row: a recordset that starts at EOF means the USERID is absent
            ' and gets an INSERT, otherwise an UPDATE. It is closed straight away, so at most one
            ' lookup recordset is open at a time.
            w_newRS2 = w_newDB.OpenRecordset(w_SQLStr2, DAO.RecordsetTypeEnum.dbOpenDynaset)

            If w_newRS2.EOF = True Then
                w_RecExistFlg = False
            Else
                w_RecExistFlg = True
            End If

            w_newRS2.Close()

            w_newRS2 = Nothing

            ' Only CERTIFICATE rows are matched by USERID, then updated or inserted. The other
            ' tables were emptied above and are inserted as they are.
            If w_RecExistFlg = True Then
                'CERTIFICATEテーブルを新規ファイルにＵＰＤＡＴＥ
                w_SQLStr = "UPDATE CERTIFICATE " _
                         & "SET PASSWD = " & stSqlStrChk(w_oldRS.Fields("PASSWD").Value, 1) _
                         & " ,AUTH = " & stSqlStrChk(w_oldRS.Fields("AUTH").Value, 0) _
                         & " ,USERNM = " & stSqlStrChk(w_oldRS.Fields("USERNM").Value, 1) _
                         & " WHERE USERID = " & stSqlStrChk(w_oldRS.Fields("USERID").Value, 1)
                w_newDB.Execute(w_SQLStr, DAO.RecordsetOptionEnum.dbFailOnError)
            Else
                'CERTIFICATEテーブルを新規ファイルにＩＮＳＥＲＴ
                w_SQLStr = "INSERT INTO CERTIFICATE(USERID,PASSWD,AUTH,USERNM) " _
                         & "VALUES(" & stSqlStrChk(w_oldRS.Fields("USERID").Value, 1) _
                         & "," & stSqlStrChk(w_oldRS.Fields("PASSWD").Value, 1) _
                         & "," & stSqlStrChk(w_oldRS.Fields("AUTH").Value, 0) _
                         & "," & stSqlStrChk(w_oldRS.Fields("USERNM").Value, 1) _
                         & ")"
                w_newDB.Execute(w_SQLStr, DAO.RecordsetOptionEnum.dbFailOnError)
            End If

            w_oldRS.MoveNext()
        Loop

        'RecordSet終了
        w_oldRS.Close()
        w_oldRS = Nothing

        If Not IsNothing(w_newRS2) Then
            w_newRS2.Close()
            w_newRS2 = Nothing
        End If

        'CSVWORKテーブルのデータ移行
        '旧ＳＳファイルからCSVWORKテーブルのデータを取得
        w_SQLStr = "SELECT IDM,EMPCD,EMPNM,EMPKN,VALIDFLG,VALIDTERM,CERTFLG,USERNOTES,DOORNO FROM CSVWORK"
        w_oldRS = w_oldDB.OpenRecordset(w_SQLStr, DAO.RecordsetTypeEnum.dbOpenDynaset)

        ' Each old row becomes one INSERT. Every value passes through stSqlStrChk before
        ' concatenation, with the same second argument for a given column in every table here,
        ' e.g. DOORNO always 0 and IDM always 1.
        Do Until w_oldRS.EOF = True
            'CSVWORKテーブルにに新規登録 旧ＳＳファイルから取得したデータを登録する
            w_SQLStr = "INSERT INTO CSVWORK(IDM,EMPCD,EMPNM,EMPKN,VALIDFLG,VALIDTERM,CERTFLG,USERNOTES,DOORNO) " _
                     & "VALUES(" & stSqlStrChk(w_oldRS.Fields("IDM").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("EMPCD").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("EMPNM").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("EMPKN").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("VALIDFLG").Value, 0) _
                     & "," & stSqlStrChk(w_oldRS.Fields("VALIDTERM").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("CERTFLG").Value, 0) _
                     & "," & stSqlStrChk(w_oldRS.Fields("USERNOTES").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("DOORNO").Value, 0) _
                     & ")"
            ' dbFailOnError makes a failing INSERT raise an error, which reaches DB_MDBOpen_Err
            ' and rolls back every table written so far, including the deletes.
            w_newDB.Execute(w_SQLStr, DAO.RecordsetOptionEnum.dbFailOnError)
            w_oldRS.MoveNext()
        Loop
        'RecordSet終了
        w_oldRS.Close()
        w_oldRS = Nothing

        'DOORSテーブルのデータ移行
        '旧ＳＳファイルからDOORSテーブルのデータを取得
        w_SQLStr = "SELECT DOORNO,BOARDNO,SERIALNO,LOTNO,NOTES FROM DOORS"
        ' The DOORNO values copied here are what bRegOpenHistory later reads from the new database
        ' to find each door's history CSV.
        w_oldRS = w_oldDB.OpenRecordset(w_SQLStr, DAO.RecordsetTypeEnum.dbOpenDynaset)

        Do Until w_oldRS.EOF = True
            'DOORSテーブルにに新規登録 旧ＳＳファイルから取得したデータを登録する
            w_SQLStr = "INSERT INTO DOORS(DOORNO,BOARDNO,SERIALNO,LOTNO,NOTES) " _
                     & "VALUES(" & stSqlStrChk(w_oldRS.Fields("DOORNO").Value, 0) _
                     & "," & stSqlStrChk(w_oldRS.Fields("BOARDNO").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("SERIALNO").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("LOTNO").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("NOTES").Value, 1) _
                     & ")"


            w_newDB.Execute(w_SQLStr, DAO.RecordsetOptionEnum.dbFailOnError)

            w_oldRS.MoveNext()
        Loop
        'RecordSet終了
        w_oldRS.Close()
        w_oldRS = Nothing

        'USERSテーブルのデータ移行
        '旧ＳＳファイルからUSERSテーブルのデータを取得
        w_SQLStr = "SELECT USERSID,IDM,EMPCD,EMPNM,EMPKN,VALIDFLG,VALIDTERM,CERTFLG,NOTES FROM USERS"
        ' USERSID is copied as a value rather than generated anew, so the DOORUSER rows copied
        ' next still refer to the same users and DOORNO values as in the old file.
        w_oldRS = w_oldDB.OpenRecordset(w_SQLStr, DAO.RecordsetTypeEnum.dbOpenDynaset)

        Do Until w_oldRS.EOF = True
            'USERSテーブルににに新規登録 旧ＳＳファイルから取得したデータを登録する
            w_SQLStr = "INSERT INTO USERS(USERSID,IDM,EMPCD,EMPNM,EMPKN,VALIDFLG,VALIDTERM,CERTFLG,NOTES) " _
                     & "VALUES(" & stSqlStrChk(w_oldRS.Fields("USERSID").Value, 0) _
                     & "," & stSqlStrChk(w_oldRS.Fields("IDM").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("EMPCD").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("EMPNM").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("EMPKN").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("VALIDFLG").Value, 0) _
                     & "," & stSqlStrChk(w_oldRS.Fields("VALIDTERM").Value, 1) _
                     & "," & stSqlStrChk(w_oldRS.Fields("CERTFLG").Value, 0) _
                     & "," & stSqlStrChk(w_oldRS.Fields("NOTES").Value, 1) _
                     & ")"

            w_newDB.Execute(w_SQLStr, DAO.RecordsetOptionEnum.dbFailOnError)

            w_oldRS.MoveNext()
        Loop
        'RecordSet終了
        w_oldRS.Close()
        w_oldRS = Nothing

        'DOORUSERテーブルのデータ移行
        '旧ＳＳファイルからDOORUSERテーブルのデータを取得
        w_SQLStr = "SELECT DOORNO,USERSID FROM DOORUSER"
        w_oldRS = w_oldDB.OpenRecordset(w_SQLStr, DAO.RecordsetTypeEnum.dbOpenDynaset)

        Do Until w_oldRS.EOF = True
            'DOORUSERテーブルににに新規登録 旧ＳＳファイルから取得したデータを登録する
            w_SQLStr = "INSERT INTO DOORUSER(DOORNO,USERSID) " _
                     & "VALUES(" & stSqlStrChk(w_oldRS.Fields("DOORNO").Value, 0) _
                     & "," & stSqlStrChk(w_oldRS.Fields("USERSID").Value, 0) _
                     & ")"
            w_newDB.Execute(w_SQLStr, DAO.RecordsetOptionEnum.dbFailOnError)
            w_oldRS.MoveNext()
        Loop
        'RecordSet終了
        w_oldRS.Close()
        w_oldRS = Nothing

        'USERREGWORKテーブルのデータ移行
        '旧ＳＳファイルからUSERREGWORKテーブルのデータを取得
        w_SQLStr = "SELECT IDM FROM USERREGWORK"
        w_oldRS = w_oldDB.OpenRecordset(w_SQLStr, DAO.RecordsetTypeEnum.dbOpenDynaset)

        Do Until w_oldRS.EOF = True
            'USERREGWORKテーブルににに新規登録 旧ＳＳファイルから取得したデータを登録する
            w_SQLStr = "INSERT INTO USERREGWORK(IDM) " _
                     & "VALUES(" & stSqlStrChk(w_oldRS.Fields("IDM").Value, 1) _
                     & ")"
            w_newDB.Execute(w_SQLStr, DAO.RecordsetOptionEnum.dbFailOnError)
            w_oldRS.MoveNext()
        Loop

        ' The commit comes before the last recordset and the databases are closed, and bTransFlg
        ' is cleared right after it, so an error while closing returns False without undoing the
        ' committed data.
        w_DAOWSpace.CommitTrans()

        bTransFlg = False

        'RecordSet終了
        w_oldRS.Close()
        w_oldRS = Nothing

        '閉じる
        w_oldDB.Close()
        w_oldDB = Nothing

        w_newDB.Close()
        w_newDB = Nothing
        w_DAOWSpace.Close()
        w_DAOWSpace = Nothing

        ' Only this path sets True; the handler below leaves the default False.
        bConvertOldMdbToNewMdb = True

        Exit Function

DB_MDBOpen_Err:
        ' The IsNothing guards are needed because the error may occur before any of these objects
        ' was assigned, for example when the old database cannot be opened.
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, My.Application.Info.Title)

        If Not IsNothing(w_oldRS) Then
            w_oldRS.Close()
            w_oldRS = Nothing
        End If

        If Not IsNothing(w_oldDB) Then
            w_oldDB.Close()
            w_oldDB = Nothing
        End If

        If Not IsNothing(w_newRS2) Then
            w_newRS2.Close()
            w_newRS2 = Nothing
        End If

        If Not IsNothing(w_newDB) Then
            w_newDB.Close()
            w_newDB = Nothing
        End If

        If Not IsNothing(w_DAOWSpace) Then
            ' Rollback runs only when the error fell between BeginTrans and CommitTrans.
            If bTransFlg = True Then
                w_DAOWSpace.Rollback()
            End If
            w_DAOWSpace.Close()
            w_DAOWSpace = Nothing
        End If

        Exit Function

    End Function

    '概要：開錠履歴の移行
    Private Function bRegOpenHistory() As Boolean

        ' Set to False at the start and again in the handler, so every exit other than the success
        ' path returns False.
        bRegOpenHistory = False

        Dim bExistFlg As Boolean
        Dim bInsEnableFlg As Boolean
        Dim iFno As Short
        Dim w_DAODBEngine As DAO.DBEngine
        Dim w_DAOWSpace As DAO.Workspace
        Dim w_sysDB As DAO.Database
        Dim w_sysRS As DAO.Recordset
        Dim w_histRS As DAO.Recordset

        Dim w_SQLStr As String
        Dim w_strPath As String
        Dim w_strWORK As String
        Dim w_strDirName As String
        Dim w_strArray() As String
        Dim w_strSQL As String
        Dim bTransFlg As Boolean = False


        On Error GoTo DB_bRegOpenHistory_Err
        '開錠履歴が格納されているパス取得
        w_strDirName = stGetIni("SYSTEMINFO", "DefaultLogDir", txtFolderPath.Text & "\SecureStorage.ini", "")
        ' The folder comes from DefaultLogDir in the old install's ini; an empty value fails the
        ' step here, before any database is opened or transaction started.
        If Len(w_strDirName) = 0 Then
            MsgBox("旧CylebexLogのパスが取得できません。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Exit Function
        End If

        ' Guarantees a trailing backslash, e.g. D:\Log becomes D:\Log\.
        If Strings.Right(w_strDirName, 1) <> "\" Then
            w_strDirName = w_strDirName & "\"
        End If

        w_DAODBEngine = DAODBEngine_definst
        w_DAOWSpace = w_DAODBEngine.Workspaces(0)
        'ＳＳ用Mdbファイルオープン
        w_sysDB = w_DAOWSpace.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")

        '開錠履歴トランザクション開始
        w_DAOWSpace.BeginTrans()
        ' All history inserts for all doors share this one transaction, so an error in any file
        ' undoes the rows already inserted from every file.
        bTransFlg = True

        w_SQLStr = "SELECT DOORNO FROM DOORS"
        ' Iterates the new database's DOORS rows, which the table copy has just filled from the
        ' old file.
        w_sysRS = w_sysDB.OpenRecordset(w_SQLStr, DAO.RecordsetTypeEnum.dbOpenDynaset)

        ' One CSV per door number; a door whose file is not in the folder adds no history and does
        ' not fail the step.
        Do Until w_sysRS.EOF = True

            '開錠台帳が存在する場合開錠台帳を読込み
            w_strPath = w_strDirName & "\開錠履歴_" & CStr(w_sysRS.Fields("DOORNO").Value) & ".csv"

            bExistFlg = False
            '設定されているパスに旧開錠履歴が存在する場合
            If Len(Dir(w_strPath, FileAttribute.Normal)) > 0 Then
                bExistFlg = True

                'ファイルオープン
                iFno = FreeFile()
                FileOpen(iFno, w_strPath, OpenMode.Input, OpenAccess.Default, OpenShare.Default)

                'ファイルの最終行まで読込む                   
                Do Until EOF(iFno)

                    w_strArray = Nothing
                    ' GetArrayData splits the line, and its elements are used as 0 HISTTIME, 1
                    ' STATUS, 2 EMPNM and 3 IDM; a line giving fewer than four elements raises an
                    ' error that ends in the handler and rolls back the whole import.
                    w_strWORK = LineInput(iFno)
                    w_strArray = GetArrayData(w_strWORK)

                    '選択された扉番号、及び、開閉日時の履歴が、既にＤＢに格納されていた場合は、ＤＢに格納しない。
                    '同じ条件のデータを抽出します。
                    w_strSQL = "SELECT * FROM OPENHISTWORK WHERE DOORNO = " & w_sysRS.Fields("DOORNO").Value _
                                                              & " AND HISTTIME = " & stSqlStrChk(w_strArray(0), 4) _
                                                              & " AND STATUS = " & stSqlStrChk(w_strArray(1), 1) _
                                                              & " AND IDM = " & stSqlStrChk(w_strArray(3), 1)
                    w_histRS = w_sysDB.OpenRecordset(w_strSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

                    ' bInsEnableFlg is True when a matching row exists, which means the line is
                    ' skipped; only False leads to the INSERT.
                    If w_histRS.EOF = True Then
                        bInsEnableFlg = False
                    Else
                        bInsEnableFlg = True
                    End If

                    w_histRS.Close()
                    w_histRS = Nothing

                    '同じデータが存在しない場合
                    If bInsEnableFlg = False Then
                        w_SQLStr = "INSERT INTO OPENHISTWORK(DOORNO,HISTTIME,STATUS,IDM,EMPNM) VALUES(" & w_sysRS.Fields("DOORNO").Value _
                                                                                                        & "," & stSqlStrChk(w_strArray(0), 4) _
                                                                                                        & "," & stSqlStrChk(w_strArray(1), 1) _
                                                                                                        & "," & stSqlStrChk(w_strArray(3), 1) _
                                                                                                        & "," & stSqlStrChk(w_strArray(2), 1) _
                                                                                                        & ")"
                        ' dbFailOnError turns a failing INSERT into an error, so the import is
                        ' never committed with some lines silently missing.
                        w_sysDB.Execute(w_SQLStr, DAO.RecordsetOptionEnum.dbFailOnError)
                    End If

                Loop

                '開いたファイルを全てクローズする。
                FileClose(iFno)

            End If

            ' Advancing the door recordset only after the file for this door is fully read keeps
            ' w_sysRS on the DOORNO used in the SQL above.
            w_sysRS.MoveNext()
        Loop


        '開錠履歴トランザクション終了
        w_DAOWSpace.CommitTrans()
        ' From here the history is committed; an error while closing returns False without undoing
        ' it.
        bTransFlg = False

        'RecordSet終了
        w_sysRS.Close()
        w_sysRS = Nothing

        'DoorsテーブルClose
        w_sysDB.Close()
        w_sysDB = Nothing

        'Close
        w_DAOWSpace.Close()
        w_DAOWSpace = Nothing

        ' Only this path returns True; the handler sets False again.
        bRegOpenHistory = True

        Exit Function

DB_bRegOpenHistory_Err:
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, My.Application.Info.Title)
        ' iFno is still 0 when an error comes before any file was opened, so no FileClose happens
        ' then.
        If iFno > 0 Then FileClose(iFno)

        If Not IsNothing(w_sysRS) Then
            w_sysRS.Close()
            w_sysRS = Nothing
        End If

        If Not IsNothing(w_sysDB) Then
            w_sysDB.Close()
            w_sysDB = Nothing
        End If

        If Not IsNothing(w_DAOWSpace) Then
            ' Rollback runs only when the error fell between BeginTrans and CommitTrans.
            If bTransFlg = True Then w_DAOWSpace.Rollback()
            w_DAOWSpace.Close()
            w_DAOWSpace = Nothing
        End If
        bRegOpenHistory = False
        Exit Function

    End Function

    '   機能        : iniファイル設定を読込む
    '   返却値    : True  - 正常終了
    '               False - 異常終了
    Private Function bSetIniFile() As Boolean
        Dim w_strResult As String


        ' Every key below follows the same steps: read from the old install's ini with "" as
        ' default, then write through mfSetIni. The first write that returns 0 jumps to
        ' End_bSetIniFile with the result still False, leaving the keys written before it in the
        ' new ini.
        bSetIniFile = False

        '前回ログイン失敗時の訂正    
        w_strResult = stGetIni("SYSTEMINFO", "DoLogin", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "DoLogin", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        ' ログ出力先ディレクトリ
        w_strResult = stGetIni("SYSTEMINFO", "DefaultLogDir", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "DefaultLogDir", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        ' 運用モード:SecureStorage
        w_strResult = stGetIni("SYSTEMINFO", "OpeMode", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "OpeMode", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        ' 画面モード:試験モード
        w_strResult = stGetIni("SYSTEMINFO", "ScrMode", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "ScrMode", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '開錠履歴表示デフォルト
        w_strResult = stGetIni("SYSTEMINFO", "DefaultHistMode", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "DefaultHistMode", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If

        ' Read and written the same way as the keys before it, so an empty value leaves the new
        ' ini's MaxRetryCnt as it was.
        w_strResult = stGetIni("SYSTEMINFO", "MaxRetryCnt", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "MaxRetryCnt", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '画面モード(1:SecureStorage 2:ESMER)
        w_strResult = stGetIni("SYSTEMINFO", "DefaultStorage", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "DefaultStorage", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If

        w_strResult = stGetIni("SYSTEMINFO", "EventLogLevel", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "EventLogLevel", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If

        w_strResult = stGetIni("SYSTEMINFO", "ReadCsvHead", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "ReadCsvHead", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If

        w_strResult = stGetIni("SYSTEMINFO", "DataType", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "DataType", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If

        w_strResult = stGetIni("SYSTEMINFO", "SSFCFlg", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "SSFCFlg", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If

        ' LogPtnCnt is copied as a plain value; the code below copies only the LOGPTN01 and
        ' LOGPTN02 sections, whatever number it holds.
        w_strResult = stGetIni("SYSTEMINFO", "LogPtnCnt", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SYSTEMINFO", "LogPtnCnt", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        ''MessagePattern
        '開始時刻
        w_strResult = stGetIni("LOGPTN01", "Stime", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("LOGPTN01", "Stime", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '終了時刻
        w_strResult = stGetIni("LOGPTN01", "ETime", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("LOGPTN01", "ETime", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '色　（-1:デフォルト）
        w_strResult = stGetIni("LOGPTN01", "Color", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("LOGPTN01", "Color", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If

        '開始時刻
        w_strResult = stGetIni("LOGPTN02", "Stime", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("LOGPTN02", "Stime", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '終了時刻
        w_strResult = stGetIni("LOGPTN02", "ETime", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("LOGPTN02", "ETime", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '色　（-1:デフォルト）
        w_strResult = stGetIni("LOGPTN02", "Color", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("LOGPTN02", "Color", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If

        'システムコード
        w_strResult = stGetIni("SSFCINFO", "SystemCode", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "SystemCode", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        'サービスコード
        w_strResult = stGetIni("SSFCINFO", "ServiceCode", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ServiceCode", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        'ブロック番号
        w_strResult = stGetIni("SSFCINFO", "READ_BLOCK", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "READ_BLOCK", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        'ID1
        '商品コード
        w_strResult = stGetIni("SSFCINFO", "ID1_SHIFT", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID1_SHIFT", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '読込有無
        w_strResult = stGetIni("SSFCINFO", "ID1_READ", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID1_READ", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        'ID2
        '商品コード
        w_strResult = stGetIni("SSFCINFO", "ID2_SHIFT", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID2_SHIFT", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '読込有無
        w_strResult = stGetIni("SSFCINFO", "ID2_READ", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID2_READ", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        'ID3
        '商品コード
        w_strResult = stGetIni("SSFCINFO", "ID3_SHIFT", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID3_SHIFT", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '読込有無
        w_strResult = stGetIni("SSFCINFO", "ID3_READ", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID3_READ", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        'ID4
        '商品コード
        w_strResult = stGetIni("SSFCINFO", "ID4_SHIFT", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID4_SHIFT", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '読込有無
        w_strResult = stGetIni("SSFCINFO", "ID4_READ", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID4_READ", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        'ID5
        '商品コード
        w_strResult = stGetIni("SSFCINFO", "ID5_SHIFT", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID5_SHIFT", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '読込有無
        w_strResult = stGetIni("SSFCINFO", "ID5_READ", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID5_READ", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        'ID6
        '商品コード
        w_strResult = stGetIni("SSFCINFO", "ID6_SHIFT", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID6_SHIFT", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '読込有無
        w_strResult = stGetIni("SSFCINFO", "ID6_READ", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID6_READ", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        'ID7
        '商品コード
        w_strResult = stGetIni("SSFCINFO", "ID7_SHIFT", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID7_SHIFT", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '読込有無
        w_strResult = stGetIni("SSFCINFO", "ID7_READ", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID7_READ", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        'ID8
        '商品コード
        w_strResult = stGetIni("SSFCINFO", "ID8_SHIFT", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID8_SHIFT", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        '読込有無
        w_strResult = stGetIni("SSFCINFO", "ID8_READ", txtFolderPath.Text & "\SecureStorage.ini", "")

        If mfSetIni("SSFCINFO", "ID8_READ", w_strResult) = 0 Then
            GoTo End_bSetIniFile
        End If
        ' Reached only when every key was either written or skipped as empty.
        bSetIniFile = True

End_bSetIniFile:

        Exit Function

    End Function

    '************************************************************************************
    '*　機能 iniファイルに設定するメソッド                                               *
    '************************************************************************************
    Private Function mfSetIni(ByRef stSname As String, ByRef stLname As String, ByRef stBuf As String) As Short

        ' Returns 1 when stBuf is empty, so a key missing or blank in the old ini is skipped and
        ' counts as success; for example an absent ScrMode leaves the new ini's ScrMode unchanged.
        ' Otherwise it returns iSetIni's code, and bSetIniFile treats 0 as failure.
        Dim iRetCd As Short

        iRetCd = 1

        If Len(stBuf) > 0 Then
            iRetCd = iSetIni(stSname, stLname, stBuf, tSysInfo.AppPath & "SecureStorage.ini")
        End If

        mfSetIni = iRetCd
    End Function


End Class
