''' <summary>
''' ログイン画面。入力されたユーザーIDとパスワードをCERTIFICATEと照合し、一致すれば
''' AUTH（0:管理者、1:一般）を権限としてメイン画面を表示する。
''' </summary>
Friend Class frmLogin

    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click

        Dim oDB As DAO.Database = Nothing
        Dim oRS As DAO.Recordset = Nothing
        Dim sSQL As String
        Dim bFound As Boolean = False
        Dim sUserNm As String = ""

        '入力チェック
        If txtUserId.Text = "" Then
            MsgBox("ユーザーIDを入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            txtUserId.Focus()
            Exit Sub
        End If
        If txtPassword.Text = "" Then
            MsgBox("パスワードを入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            txtPassword.Focus()
            Exit Sub
        End If

        ' From here any error jumps to L0. That path shows one message and closes whichever of the
        ' recordset and database were opened. The empty-input checks above are not covered.
        On Error GoTo L0

        ' 入力値はSQLに入れず、読み込んだ行と照合する
        oDB = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=YOUR_DB_PASSWORD")
        sSQL = "SELECT USERID,PASSWD,AUTH,USERNM FROM CERTIFICATE"
        oRS = oDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)

        Do Until oRS.EOF
            ' Only the first row where both USERID and PASSWD match is used, and later rows with
            ' the same pair are never read. iAuth is what frmMain_Load reads: the value 1 leaves
            ' only the first tab usable.
            If stChkNull(oRS.Fields("USERID").Value, 1) = txtUserId.Text And stChkNull(oRS.Fields("PASSWD").Value, 1) = txtPassword.Text Then
                bFound = True
                iAuth = CShort(oRS.Fields("AUTH").Value)
                sUserNm = stChkNull(oRS.Fields("USERNM").Value, 1)
                Exit Do
            End If
            oRS.MoveNext()
        Loop

        ' Both objects are released before the not-found check, so the failure exit and the
        ' success path leave nothing open.
        oRS.Close()
        oRS = Nothing
        oDB.Close()
        oDB = Nothing

        If bFound = False Then
            MsgBox("ユーザーIDまたはパスワードが正しくありません。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            txtPassword.Focus()
            Exit Sub
        End If

        subOutputLog(sUserNm & "(" & txtUserId.Text & ")がログインしました。", 0)

        ' メイン画面を閉じたらログイン画面も閉じてアプリケーションを終了する
        Dim frm As New frmMain
        ' Closing the main form closes this hidden login form as well, which ends the application.
        AddHandler frm.FormClosed, AddressOf frmMain_FormClosed
        Me.Hide()
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf AppDomain_ProcessExit
        frm.Show()

        Exit Sub

L0:
        MsgBox("ログイン情報の取得に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)

        ' OpenDatabase or OpenRecordset may have failed before assigning, so each object is closed
        ' only if it was set.
        If IsNothing(oRS) = False Then
            oRS.Close()
            oRS = Nothing
        End If

        If IsNothing(oDB) = False Then
            oDB.Close()
            oDB = Nothing
        End If
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Me.Close()
    End Sub

    ' Mono gives each message box the hidden login form as owner. Disposing it before End's
    ' finalizers run keeps a message box's finalizer from laying it out with finalized fonts.
    Private Sub AppDomain_ProcessExit(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Dispose()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Nothing has been opened at this point, so cancelling only closes the form.
        Me.Close()
    End Sub

End Class
