''' <summary>
''' Lets the operator choose which doors the user in the main form's selected grid row may open, and
''' saves that choice. setFrm and setSelectedIndex must be called before the form is shown, because
''' Load reads columns 1, 14 and 11 of that grid row. Each DOORS row becomes a row in dgv whose
''' state lives only in cell colours: Aqua in column 1 grants the door and Pink in column 2 refuses
''' it. Cell clicks swap those colours and set colorChange, which FormClosing checks before
''' discarding edits. btnUpd rewrites the user's DOORUSER rows in one transaction and copies the
''' result back into the main grid.
''' </summary>
Public Class frmSetOpenAuth
    Dim selectedIndex As Integer
    Dim doorNo As String
    Dim idm As String
    Dim usersId As String
    Dim frm As frmMain
    ''' <summary>
    ''' True once a click has changed a choice since load or save; FormClosing prompts only while it
    ''' is True.
    ''' </summary>
    Dim colorChange As Boolean
    Private Sub frmSetOpenAuth_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim stSql As String
        Dim db As DAO.Database
        Dim rs As DAO.Recordset
        Dim i As Integer
        Dim found As Boolean

        ' If frm was not set, frm is Nothing here and Load fails.
        idm = frm.dgv_UI.Item(1, selectedIndex).Value
        doorNo = frm.dgv_UI.Item(14, selectedIndex).Value
        usersId = frm.dgv_UI.Item(11, selectedIndex).Value

        Dim doors As String()
        ' Column 14 holds door numbers joined by "/", so "3/7" splits to {"3","7"}; if the value
        ' is Nothing, doors stays Nothing and every door is shown as refused.
        If Not doorNo Is Nothing Then
            doors = doorNo.Split("/"c)
        End If

        stSql = "SELECT DOORNO, NOTES FROM DOORS ORDER BY DOORNO"

        ' The third argument opens the database read-only, since Load only reads DOORS.
        db = DAODBEngine_definst.Workspaces(0).OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, True, "MS Access;pwd=YOUR_DB_PASSWORD")
        rs = db.OpenRecordset(stSql, DAO.RecordsetTypeEnum.dbOpenSnapshot)

        Do Until rs.EOF = True

            dgv.RowCount = dgv.RowCount + 1

            dgv.Item(0, dgv.RowCount - 1).Value = getDoorNo(stChkNull(rs.Fields("DOORNO").Value, 1), stChkNull(rs.Fields("NOTES").Value, 1))
            ' Both choice cells keep fixed labels; only their BackColor records which one is
            ' chosen.
            dgv.Item(1, dgv.RowCount - 1).Value = "あり"
            dgv.Item(2, dgv.RowCount - 1).Value = "なし"
            ' Column 3 keeps the raw DOORNO; btnUpd inserts this value, not the display text in
            ' column 0.
            dgv.Item(3, dgv.RowCount - 1).Value = rs.Fields("DOORNO").Value

            If Not doors Is Nothing Then
                found = False
                For i = 0 To doors.Length - 1
                    ' Matching is by text; with doors {"3","7"}, door 7 gets an Aqua column 1 and
                    ' door 5 gets a Pink column 2.
                    If doors(i).ToString = CStr(rs.Fields("DOORNO").Value) Then
                        dgv.Item(1, dgv.RowCount - 1).Style.BackColor = Color.Aqua
                        found = True
                        Exit For
                    End If
                Next

                If found Then
                    dgv.Item(1, dgv.RowCount - 1).Style.BackColor = Color.Aqua
                Else
                    dgv.Item(2, dgv.RowCount - 1).Style.BackColor = Color.Pink
                End If
            Else
                dgv.Item(2, dgv.RowCount - 1).Style.BackColor = Color.Pink
            End If


            rs.MoveNext()

        Loop

        rs.Close()
        rs = Nothing

        db.Close()
        db = Nothing

        ' Starts False so that closing without any clicks asks nothing.
        colorChange = False

        Call subOutputLog("ユーザー情報：開錠権限設定画面表示。", 0)
    End Sub

    Public Sub setSelectedIndex(ByVal val As Integer)
        selectedIndex = val
    End Sub

    Public Sub setFrm(ByRef frm As frmMain)
        Me.frm = frm
    End Sub

    Private Sub FrmSetOpenAuth_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim CloseReason As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        Dim st As New System.Diagnostics.StackTrace(True)

        ' Only UserClosing is handled; every other listed reason lets the close go ahead without a
        ' prompt.
        Select Case CloseReason
            Case System.Windows.Forms.CloseReason.MdiFormClosing
            Case System.Windows.Forms.CloseReason.UserClosing
                If colorChange Then
                    If MsgBoxResult.Ok = MsgBox("開錠権限が変更されていますが、キャンセルしてもよろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then
                        Me.Dispose()
                    Else
                        ' Cancelling keeps the form open with the unsaved colours intact.
                        Cancel = True
                        eventArgs.Cancel = Cancel
                    End If
                Else
                    Me.Dispose()
                End If
            Case System.Windows.Forms.CloseReason.TaskManagerClosing
            Case System.Windows.Forms.CloseReason.FormOwnerClosing
            Case System.Windows.Forms.CloseReason.WindowsShutDown
        End Select
    End Sub

    Private Sub dgv_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellClick
        If e.RowIndex > -1 Then
            If e.ColumnIndex = 1 Then
                ' The flag is set only when the clicked choice was not already selected, so
                ' clicking the current choice again changes nothing; the other cell is reset to
                ' White, leaving one coloured choice per row.
                If dgv.Item(e.ColumnIndex, e.RowIndex).Style.BackColor <> Color.Aqua Then
                    colorChange = True
                End If
                dgv.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.Aqua
                dgv.Item(e.ColumnIndex + 1, e.RowIndex).Style.BackColor = Color.White
            ElseIf e.ColumnIndex = 2 Then
                If dgv.Item(e.ColumnIndex, e.RowIndex).Style.BackColor <> Color.Pink Then
                    colorChange = True
                End If
                dgv.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.Pink
                dgv.Item(e.ColumnIndex - 1, e.RowIndex).Style.BackColor = Color.White
            End If
        End If

    End Sub

    Private Sub btnUpd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpd.Click
        On Error GoTo ErrHandler

        Dim ws As DAO.Workspace
        Dim db As DAO.Database
        Dim stSql As String
        Dim stDoorNo As String = ""
        Dim i As Integer
        Dim doorNames As String = ""
        Dim bTransFlg As Boolean = False

        If MsgBoxResult.Ok = MsgBox("開錠権限を更新しますか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then

            ws = DAODBEngine_definst.Workspaces(0)
            db = ws.OpenDatabase(tSysInfo.AppPath & "SecureStorage.mdb", False, False, "MS Access;pwd=YOUR_DB_PASSWORD")

            ' The DELETE and the INSERTs run in one workspace transaction, and bTransFlg tells the
            ' handler that a rollback is needed.
            ws.BeginTrans()
            bTransFlg = True

            ' All of the user's existing rows are removed first, so that afterwards the table
            ' holds exactly the Aqua rows.
            stSql = "DELETE FROM DOORUSER WHERE USERSID = " & stSqlStrChk(usersId, 0)
            db.Execute(stSql, DAO.RecordsetOptionEnum.dbFailOnError)

            For i = 0 To dgv.RowCount - 1
                If dgv.Item(1, i).Style.BackColor = Color.Aqua Then
                    stSql = "INSERT INTO DOORUSER(DOORNO,USERSID) VALUES (" & _
                            stSqlStrChk(dgv.Item(3, i).Value, 0) & "," & _
                            stSqlStrChk(usersId, 0) & ")"

                    db.Execute(stSql, DAO.RecordsetOptionEnum.dbFailOnError)
                    ' Rows for doors 3 and 7 give doorNames "3/7/", which is trimmed below to
                    ' "3/7"; with no Aqua rows, both strings stay empty.
                    stDoorNo = stDoorNo & dgv.Item(0, i).Value & "/"
                    doorNames = doorNames & dgv.Item(3, i).Value & "/"
                End If
            Next

            If stDoorNo.Length > 0 Then
                stDoorNo = stDoorNo.Substring(0, stDoorNo.Length - 1)
            End If

            If doorNames.Length > 0 Then
                doorNames = doorNames.Substring(0, doorNames.Length - 1)
            End If

            ' The flag is cleared after commit, so a later error does not attempt a rollback.
            ws.CommitTrans(0)
            bTransFlg = False

            ' The main grid gets the labels in column 3 and the raw door numbers in column 14,
            ' which is the column read back on load, once the rows are committed.
            frm.dgv_UI.Item(3, selectedIndex).Value = stDoorNo
            frm.dgv_UI.Item(14, selectedIndex).Value = doorNames
            isUpdate_UI = True

            db.Close()
            db = Nothing
            ws.Close()
            ws = Nothing

            Call subOutputLog("ユーザー情報：開錠権限を更新しました。", 0)

            ' Saved: closing asks nothing (under Mono, only a close re-enables the owner window).
            colorChange = False
            Me.Close()
        End If

        Exit Sub
ErrHandler:
        ' Any failing statement jumps here; answering Cancel to the confirmation never reaches
        ' this point because Exit Sub comes first.
        MsgBox("開錠権限の更新に失敗しました。" & vbCrLf & "ErrNo=" & Err.Number & ":" & Err.Description, MsgBoxStyle.Exclamation, My.Application.Info.Title)
        If Not IsNothing(db) Then
            db.Close()
            db = Nothing
        End If

        If Not IsNothing(ws) Then
            ' The rollback runs only while the transaction is still open and undoes the DELETE and
            ' any INSERTs made so far; the form stays open with the choices still shown.
            If bTransFlg = True Then ws.Rollback()
            ws.Close()
            ws = Nothing
        End If

    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' Goes through FrmSetOpenAuth_FormClosing instead of disposing directly, so unsaved
        ' changes can be confirmed there.
        Me.Close()

    End Sub

End Class
