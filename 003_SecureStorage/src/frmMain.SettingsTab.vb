' Drives the settings tab of the main form: an administrator grid (dgv_SET), a colour grid
' (dgvColor_Set) and buttons that save single settings. Every save button follows the same path:
' optional validation, an OK/Cancel confirmation, then bUpdate_SET or bUpdateIni with a numeric
' selector, then a success or failure message. In dgv_SET a read-only ID cell (column 1) marks a
' row treated as existing, and column 6 holds a row state flag: "U" for an edited existing row,
' "I" for a newly typed row. Columns 2 and 3 are masked both when shown and when edited. The data
' type and SSFC settings restrict each other through tSysInfo.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' SET CellContentClick
    ''' </summary>
    Private Sub dgv_SET_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_SET.CellContentClick

        '# <概要> ##############################################
        '# SET CellContentClick
        '# <機能>
        '#　管理者情報一覧のイベント
        '# - 削除ボタンクリックイベント(削除)

        Dim myStr As String
        ' Holds the result of the database delete, so the grid row is removed only when it
        ' succeeded.
        Dim ret As Boolean

        '0.初期処理
        If e.RowIndex = -1 Then
            Exit Sub
        End If

        '削除ボタンクリック時
        If e.ColumnIndex = dgv_SET.Columns("SET_Column1").Index Then

            ' An editable ID with an empty flag is the blank trailing row that nothing has been
            ' typed into yet, so there is nothing to delete.
            If (Not dgv_SET(1, e.RowIndex).ReadOnly) And (dgv_SET(6, e.RowIndex).Value = "") Then
                Exit Sub
            End If

            If MsgBoxResult.Ok = MsgBox("ユーザーID:　　　　　　[" & _
                             dgv_SET(1, e.RowIndex).Value & "]" & vbNewLine & _
                             "の管理者情報を削除しますか？", _
                                MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Application.Info.Title) Then

                ' Existing rows are deleted in the database first, and the grid row is removed
                ' only on success, so the grid never drops a row that is still stored.
                If dgv_SET(1, e.RowIndex).ReadOnly = True Then
                    '既存の場合

                    'DB削除処理
                    ret = bDelete_SET(dgv_SET(1, e.RowIndex).Value)
                    If ret = True Then
                        MsgBox("管理者情報を削除しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                        ' The log text reads the ID before RemoveAt, because after removal this
                        ' row index points at the next row.
                        myStr = "ユーザーID：" & dgv_SET(1, e.RowIndex).Value & "を削除しました。"
                        subOutputLog(myStr, 0)

                        'リスト削除
                        dgv_SET.Rows.RemoveAt(e.RowIndex)

                    Else
                        MsgBox("管理者情報の削除に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)

                    End If

                Else
                    '新規の場合
                    MsgBox("管理者情報を削除しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                    ' A new row was never saved, so it is only removed from the grid, with no
                    ' database call.
                    dgv_SET.Rows.RemoveAt(e.RowIndex)

                End If

            Else
                ' A cancelled delete is logged as well as a completed one.
                myStr = "ユーザーID：" & dgv_SET(1, e.RowIndex).Value & "の削除をキャンセルしました。"
                subOutputLog(myStr, 0)

            End If

        End If

    End Sub

    Private Sub dgvColor_Set_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvColor_Set.CellContentClick

        '# <概要> ##############################################
        '# dgvColor CellContentClick
        '# <機能>
        '#　ボタンクリックイベント
        Dim myColorDialog As ColorDialog

        If e.RowIndex = -1 Then
            Exit Sub
        End If

        ' Only the button column opens the picker. The swatch in column 2 and the code text in
        ' column 4 are kept in step.
        If e.ColumnIndex = Me.dgvColor_Set.Columns("SET_C_Column4").Index Then
            myColorDialog = New ColorDialog()
            ' The dialog opens on the swatch's current colour.
            myColorDialog.Color = dgvColor_Set(2, e.RowIndex).Style.BackColor

            'ダイアログを表示する
            If myColorDialog.ShowDialog() = DialogResult.OK Then
                'OKボタンがクリックされたとき、選択された色を表示
                dgvColor_Set(2, e.RowIndex).Style.BackColor = myColorDialog.Color
                ' Stores the colour as "&H" plus two hex digits each in blue, green, red order.
                ' For example, pure red (R=255, G=0, B=0) becomes "&H0000FF".
                dgvColor_Set(4, e.RowIndex).Value = "&H" & myColorDialog.Color.B.ToString("X2") & _
                                                                                myColorDialog.Color.G.ToString("X2") & _
                                                                                myColorDialog.Color.R.ToString("X2")
            End If

        End If


    End Sub


    Private Sub btnUpdCertificate_Set_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdCertificate_Set.Click
        ' The grid contents must pass bInputCheck_SET before the user is even asked to confirm.
        If bInputCheck_SET(Me) Then
            If MsgBoxResult.Ok = MsgBox("管理者情報を変更しますか？", _
                                       MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then
                If bUpdate_SET(Me) Then
                    MsgBox("管理者情報を変更しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                Else
                    MsgBox("管理者情報の変更に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                End If
            End If
        End If
    End Sub

    Private Sub btnUpdDoLogin_Set_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdDoLogin_Set.Click
        If MsgBoxResult.Ok = MsgBox("ログイン画面表示の設定を変更しますか？", _
                                       MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then
            ' Selector 0 of bUpdateIni saves the login screen display setting.
            If bUpdateIni(0, Me) Then
                MsgBox("ログイン画面表示の設定を変更しました。", MsgBoxStyle.Information, My.Application.Info.Title)
            Else
                MsgBox("ログイン画面表示の設定の変更に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            End If
        End If
    End Sub

    Private Sub btnRefDefaultLogDir_Set_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefDefaultLogDir_Set.Click

        Dim fbdlg As New FolderBrowserDialog

        With fbdlg
            '上部に表示する説明テキストを指定する
            .Description = "フォルダを指定してください。"
            '「新しいフォルダーを作成する」ボタンを表示しない
            .ShowNewFolderButton = False
            '既定のフォルダを指定する
            .SelectedPath = txtDefaultLogDir_Set.Text
        End With

        'ダイアログを表示する
        If fbdlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' The text box changes only on OK. Nothing is saved until the update button is
            ' pressed.
            txtDefaultLogDir_Set.Text = fbdlg.SelectedPath
        End If

    End Sub

    Private Sub btnUpdDefaultLogDir_Set_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdDefaultLogDir_Set.Click

        ' The text is trimmed, so a blank or spaces-only entry counts as empty. The existence
        ' check also uses the trimmed path.
        If Len(Trim(txtDefaultLogDir_Set.Text)) <= 0 Then
            MsgBox("ログファイル初期ディレクトリを入力してください。", MsgBoxStyle.Exclamation, My.Application.Info.Title)

        ElseIf Not Directory.Exists(Trim(txtDefaultLogDir_Set.Text)) Then
            MsgBox("存在しないフォルダが入力されています。", MsgBoxStyle.Exclamation, My.Application.Info.Title)

        Else

            If MsgBoxResult.Ok = MsgBox("ログファイル初期ディレクトリの設定を変更しますか？", _
                                           MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then
                ' Selector 1 saves the log file initial directory.
                If bUpdateIni(1, Me) Then
                    MsgBox("ログファイル初期ディレクトリの設定を変更しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                Else
                    MsgBox("ログファイル初期ディレクトリの設定の変更に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                End If
            End If

        End If


    End Sub

    Private Sub btnUpdDataType_Set_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdDataType_Set.Click
        ' While the saved SSFC flag is 1, only combo index 1 (ID operation) is accepted. This rule
        ' is checked before confirmation.
        If (tSysInfo.SSFCFlg = 1) And (cmbDataType_Set.SelectedIndex <> 1) Then
            MsgBox("SSFC対応の場合、ID運用以外に変更できません。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Exit Sub
        End If

        If MsgBoxResult.Ok = MsgBox("運用タイプの設定を変更しますか？", _
                                       MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then
            If bUpdateIni(2, Me) Then
                MsgBox("運用タイプの設定を変更しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                ' The data type label is refreshed only after a successful save.
                subSetDataTypeLbl()
            Else
                MsgBox("運用タイプの設定の変更に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            End If
        End If

    End Sub

    Private Sub btnUpdSsfcflg_Set_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdSsfcflg_Set.Click

        ' This is the reverse rule. Turning SSFC on needs the stored tSysInfo.DataType to be 1,
        ' not the combo's value, so an unsaved combo change does not count.
        If (tSysInfo.DataType <> 1) And (rbtnSsfcFlg1_Set.Checked = True) Then
            MsgBox("ID運用以外ではSSFC対応に変更できません。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Exit Sub
        End If

        If MsgBoxResult.Ok = MsgBox("SSFCの設定を変更しますか？", _
                                       MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then
            ' Selector 3 saves the SSFC flag.
            If bUpdateIni(3, Me) Then
                MsgBox("SSFCの設定を変更しました。", MsgBoxStyle.Information, My.Application.Info.Title)
            Else
                MsgBox("SSFCの設定の変更に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            End If
        End If

    End Sub

    Private Sub btnUpdFontColor_Set_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdFontColor_Set.Click
        ' The colour grid is validated by bInputCheck_C_SET before selector 5 saves it.
        If bInputCheck_C_SET(Me) Then
            If MsgBoxResult.Ok = MsgBox("履歴一覧の文字色を変更しますか？", _
                                           MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then
                If bUpdateIni(5, Me) Then
                    MsgBox("履歴一覧の文字色を変更しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                Else
                    MsgBox("履歴一覧の文字色を変更に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' dgv EditingControlShowing
    ''' </summary>
    Private Sub dgv_Set_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgv_SET.EditingControlShowing

        ' TryCast gives Nothing for editors that are not text boxes, such as combo or check cells,
        ' and those are left alone.
        Dim TB As TextBox = TryCast(e.Control, TextBox)
        If TB IsNot Nothing Then
            ' Masking is set explicitly on or off on every edit, because the grid can reuse the
            ' same editing text box for the next cell.
            TB.UseSystemPasswordChar = IsPasswordCell(dgv_SET.CurrentCellAddress)
            ' The editor is loaded from the cell's stored value, so the user edits the real text
            ' rather than the asterisks that CellFormatting shows.
            TB.Text = stChkNull(dgv_SET.CurrentCell.Value, 1)
        End If
    End Sub

    ''' <summary>
    ''' dgv CellFormatting
    ''' </summary>
    Private Sub dgv_Set_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgv_SET.CellFormatting
        If IsPasswordCell(e.RowIndex, e.ColumnIndex) Then
            ' Shows one asterisk per character, for example "abc12" becomes "*****". An empty or
            ' missing value shows nothing.
            e.Value = StrDup(Len(e.Value), "*"c)
        End If
    End Sub

    ''' <summary>
    ''' PW Cell Checker
    ''' </summary>
    Private Function IsPasswordCell(ByVal row As Integer, ByVal column As Integer) As Boolean
        ' The row is not used. Columns 2 and 3 are password columns in every row, including the
        ' new-row line.
        If (column = 2) Or (column = 3) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' PW Cell Checker
    ''' </summary>
    Private Function IsPasswordCell(ByVal address As Point) As Boolean
        ' CurrentCellAddress has X as the column and Y as the row, so they are swapped into the
        ' (row, column) overload.
        Return IsPasswordCell(address.Y, address.X)
    End Function

    ''' <summary>
    ''' dgv SET CellValueChanged
    ''' </summary>
    Private Sub dgv_SET_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' This handler is attached with AddHandler, not Handles, so it can detach itself. Writing
        ' column 6 and growing RowCount below would otherwise raise CellValueChanged again and
        ' re-enter this method.
        RemoveHandler dgv_SET.CellValueChanged, AddressOf dgv_SET_CellValueChanged

        If dgv_SET.Item(e.ColumnIndex, e.RowIndex).Visible Then
            ' Any change to an existing row marks it "U".
            If dgv_SET(1, e.RowIndex).ReadOnly = True Then
                'ID編集不可の場合U

                dgv_SET(6, e.RowIndex).Value = "U"

            ElseIf dgv_SET(6, e.RowIndex).Value = "" Then
                'ID編集可能かフラグが空の場合I そして新規行追加

                dgv_SET(6, e.RowIndex).Value = "I"

                ' The first edit of a new row flags it "I" and appends one more blank row, so
                ' there is always an empty row to type into. The empty-flag test keeps this to one
                ' append per row.
                dgv_SET.RowCount = dgv_SET.RowCount + 1

                ' The new last row gets 0 in column 5 as its starting value.
                dgv_SET(5, dgv_SET.RowCount - 1).Value = 0

            End If

        End If


        AddHandler dgv_SET.CellValueChanged, AddressOf dgv_SET_CellValueChanged
    End Sub

    ''' <summary>
    ''' SET CellPainting
    ''' </summary>
    Private Sub dgv_SET_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgv_SET.CellPainting
        ' Only row header cells (column -1) of data rows are custom-painted. The column header row
        ' and ordinary cells keep default painting.
        If e.ColumnIndex < 0 And e.RowIndex >= 0 Then
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            Dim r As Rectangle = e.CellBounds
            ' The number is inset 2 pixels from the cell edges.
            r.Inflate(-2, -2)

            ' Row numbers are 1-based, so row index 0 shows "1".
            TextRenderer.DrawText(e.Graphics, _
                                  (e.RowIndex + 1).ToString(), _
                                  e.CellStyle.Font, _
                                  r, e.CellStyle.ForeColor, _
                                  TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
            ' Marking the event handled stops the default painting from drawing over the number.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' SET CellEnter
    ''' </summary>
    Private Sub dgv_SET_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_SET.CellEnter

        Dim myColNo As Integer
        Dim myRowNo As Integer
        Dim imeMode As System.Windows.Forms.ImeMode

        myColNo = e.ColumnIndex
        myRowNo = e.RowIndex

        ' The last entered cell is kept in the form-level colNo and rowNo fields.
        colNo = myColNo
        rowNo = myRowNo

        ' IME input is turned off for the ID and password columns (1 to 3) and on for all others.
        Select Case myColNo
            Case 1, 2, 3
                imeMode = System.Windows.Forms.ImeMode.Disable
            Case Else
                imeMode = System.Windows.Forms.ImeMode.On

        End Select

        Me.dgv_SET.ImeMode = imeMode

    End Sub


    ''' <summary>
    ''' CSV書出し・読込ボタン
    ''' </summary>
    Private Sub pnlShowCsv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlShowCsv.MouseDown

        ' A hidden toggle needs a right click while both Ctrl and Shift are held. Only those two
        ' modifier bits are compared, so also holding Alt still triggers it.
        If (Control.ModifierKeys And (Keys.Control Or Keys.Shift)) = (Keys.Control Or Keys.Shift) AndAlso _
            e.Button = MouseButtons.Right Then
            MsgBox("CSV書出し・読込ボタンの表示/非表示を切り替えます。", vbInformation, My.Application.Info.Title)
            ' Only the visibility flag is flipped here.
            blnShowCsv = Not blnShowCsv

        End If

    End Sub

End Class
