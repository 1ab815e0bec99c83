' Event handlers for four tabs of the main form: open/close history (_HI), user information (_UI),
' door information (_DI) and clock setting (_TS). Most button handlers pass the form to shared
' routines that read and fill its controls. The user and door grids follow one pattern: CellEnter
' stores colNo/rowNo and sets the IME mode, EditingControlShowing attaches a KeyPress filter that
' reads colNo, and CellEndEdit detaches it. CellValueChanged marks edited rows "U" or "I" in a
' flag column and keeps a blank row at the bottom; reloads detach it so loaded data is not
' flagged. After a successful delete or update, the isUpdate_ flag is set and the user or door
' combo boxes on all three tabs are refilled.
Option Explicit On

Imports System.IO.Ports

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region "共通"

    ''' <summary>
    ''' テキストボックスに入力できる文字をテンキーに制限する。
    ''' </summary>
    Private Sub txtExpDate_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                                                                                            Handles txtExpDate_HI.KeyPress, txtExpDate_UI.KeyPress, _
                                                                                            txtExpDate_DI.KeyPress

        ' Backspace and the digits 0 to 9 are the only keys accepted, so a key such as "/" or "-"
        ' is swallowed and the date is typed as digits only. KeyPress sees only keystrokes, so
        ' text pasted into the box is not filtered here.
        If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> vbBack Then
            e.Handled = True
        End If

    End Sub

#End Region

#Region "開閉履歴操作"
    ''' <summary>
    ''' ロッカー指定での開錠履歴取得ボタンクリックイベント
    ''' </summary>
    Private Sub btnGetHistFromLocker_HI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetHistFromLocker_HI.Click
        ' The routine receives the form itself so it can read this tab's search controls and fill
        ' dgv_HI.
        subGetHistFromLockerButtonClick(Me)
    End Sub

    ''' <summary>
    ''' カード指定での開錠履歴取得ボタンクリックイベント
    ''' </summary>
    Private Sub btnGetHistFromCard_HI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetHistFromCard_HI.Click
        subGetHistFromCard_HI(Me)
    End Sub

    ''' <summary>
    ''' Excel出力ボタンクリックイベント
    ''' </summary>
    Private Sub btnOutputExcel_HI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutputExcel_HI.Click
        subOutputExcel_HI(Me)
    End Sub

    ''' <summary>
    ''' 検索ボタンクリックイベント
    ''' </summary>
    Private Sub btnSearch_HI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch_HI.Click
        subSearch_HI(Me)
    End Sub

    ''' <summary>
    ''' クリアボタンクリックイベント
    ''' </summary>
    Private Sub btnClear_HI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear_HI.Click
        subClear_HI(Me)
    End Sub

    ''' <summary>
    ''' オプションボタン　クリックイベント
    ''' </summary>
    Private Sub btnOption_HI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOption_HI.Click
        ' Toggles the option panel. The button shows "－" while the panel is open and "＋" while it
        ' is closed, which signals the action the next click will take.
        If pnlOption_HI.Visible = False Then
            pnlOption_HI.Visible = True
            btnOption_HI.Text = "－"
        Else
            pnlOption_HI.Visible = False
            btnOption_HI.Text = "＋"
        End If
    End Sub

    ''' <summary>
    ''' セルに連番を設定
    ''' </summary>
    Private Sub dgv_HI_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgv_HI.CellPainting
        ' A negative ColumnIndex is the row header, and RowIndex >= 0 excludes the column header
        ' row. The default header is painted first, and then the 1-based row number is drawn over
        ' it, so row index 0 shows "1". Inflate(-2, -2) leaves a 2-pixel margin on each side.
        ' Setting Handled stops the grid from painting the header again over the number.
        If e.ColumnIndex < 0 And e.RowIndex >= 0 Then
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            Dim rect As Rectangle = e.CellBounds
            rect.Inflate(-2, -2)
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString, e.CellStyle.Font, rect, e.CellStyle.ForeColor, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
            e.Handled = True
        End If
    End Sub


#End Region

#Region "ユーザー情報操作"

    ''' <summary>
    ''' セルエディットイベント
    ''' </summary>
    Private Sub dgv_UI_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgv_UI.EditingControlShowing
        ' Only text-box editors get the filter, so check box or combo columns are left alone. The
        ' grid may reuse one editing control for later cells, which is why CellEndEdit removes the
        ' handler; otherwise each edit would add another subscription.
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            TextEditCtrl_UI = DirectCast(e.Control, DataGridViewTextBoxEditingControl)
            AddHandler TextEditCtrl_UI.KeyPress, AddressOf Me.TextEditCtrl_UI_KeyPress
        End If
    End Sub

    ''' <summary>
    ''' TextBoxに入力されるキー入力を制限します。（ロッカー番号）
    ''' </summary>
    ''' <param name="sender">イベントの発生元オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub TextEditCtrl_UI_KeyPress(ByVal sender As Object, ByVal e As Windows.Forms.KeyPressEventArgs)
        ' colNo is the column last entered in dgv_UI_CellEnter. Column 8, the locker number, takes
        ' only digits and backspace. Every other column is unrestricted.
        Select Case colNo
            Case 8
                Select Case e.KeyChar
                    Case ControlChars.Back
                    Case "0"c To "9"c
                    Case Else
                        e.Handled = True
                End Select
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' セルエディットイベント
    ''' </summary>
    Private Sub dgv_UI_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_UI.CellEndEdit
        ' This is Nothing until the first text cell has been edited. Removing a handler that is
        ' not attached does nothing, so this is harmless after a non-text cell edit.
        If Not TextEditCtrl_UI Is Nothing Then
            RemoveHandler TextEditCtrl_UI.KeyPress, AddressOf Me.TextEditCtrl_UI_KeyPress
        End If
    End Sub

    ''' <summary>
    ''' ボタンクリックイベント
    ''' </summary>
    Private Sub dgv_UI_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_UI.CellContentClick

        ' The key column depends on the data type. Types 0 and 2 use column 1 (IDm or UID), and
        ' any other type uses column 5 (ID). A read-only key cell marks a row registered in the
        ' database. An editable key cell marks a row added in the grid.
        Dim colNoDataType As Integer

        ' RowIndex -1 is a click on the column header, which has no row to act on.
        If e.RowIndex <> -1 Then

            ' データごとの列番号設定
            Select Case tSysInfo.DataType
                Case 0, 2
                    colNoDataType = 1
                Case Else
                    colNoDataType = 5
            End Select


            If e.ColumnIndex = dgv_UI.Columns("UI_Column1").Index Then

                ' A row with an editable key and an empty flag in column 12 is the blank bottom
                ' row, so there is nothing to delete and no message is shown. In this comparison a
                ' cell value of Nothing also equals "".
                If dgv_UI(colNoDataType, e.RowIndex).ReadOnly = False And _
                    dgv_UI(12, e.RowIndex).Value = "" Then
                    Exit Sub
                End If

                ' Deletion needs two OK answers. The first shows column 1 and the name in column
                ' 2. The second warns that open authority is lost, while the history is kept.
                If MsgBoxResult.Ok = MsgBox(strIDMUID & ":　　　　　　[" & dgv_UI(1, e.RowIndex).Value & "]" & vbCrLf & _
                            "氏名:　　　　　　　 " & dgv_UI(2, e.RowIndex).Value & vbCrLf & _
                            "のユーザ情報を削除しますか？", _
                            MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Application.Info.Title) Then

                    If MsgBoxResult.Ok = MsgBox("ユーザ情報を削除されても、開錠履歴は残ります。" & vbCrLf & _
                        "開錠権限も削除されますので、再度、ユーザを登録した際は、" & vbCrLf & _
                        "開錠権限の再設定が必要です。ユーザ情報を削除しますか？", _
                        MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Application.Info.Title) Then
                        ' 無条件でEnableになっているため、DB登録されている行のREadOnlyを参照し
                        ' 処理を分岐。
                        If dgv_UI(colNoDataType, e.RowIndex).ReadOnly = True Then
                            ' Only database rows go to bDelete_UI, which receives both column 1
                            ' and column 5 as strings. The grid row is removed only when it
                            ' returns True.
                            If bDelete_UI(CStr(dgv_UI(1, e.RowIndex).Value), CStr(dgv_UI(5, e.RowIndex).Value)) Then

                                ' The message and log entry name the same key column chosen above:
                                ' IDm from column 1 for type 0, UID from column 1 for type 2, and
                                ' ID from column 5 otherwise.
                                Select Case tSysInfo.DataType
                                    Case 0
                                        MsgBox("IDm：" & dgv_UI(1, e.RowIndex).Value & "を削除しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                                        subOutputLog("IDm：" & dgv_UI(1, e.RowIndex).Value & "を削除しました。", 0)
                                    Case 2
                                        MsgBox("UID：" & dgv_UI(1, e.RowIndex).Value & "を削除しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                                        subOutputLog("UID：" & dgv_UI(1, e.RowIndex).Value & "を削除しました。", 0)
                                    Case Else
                                        MsgBox("ID：" & dgv_UI(5, e.RowIndex).Value & "を削除しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                                        subOutputLog("ID：" & dgv_UI(5, e.RowIndex).Value & "を削除しました。", 0)
                                End Select

                                ' The row is removed before the combo boxes are refilled, so the
                                ' deleted user no longer appears in the name lists on the history,
                                ' user and door tabs.
                                dgv_UI.Rows.RemoveAt(e.RowIndex)  '行の削除
                                isUpdate_UI = True
                                subSetCmb_EmpNm(cmbUserName_HI)
                                subSetCmb_EmpNm(cmbUserName_UI)
                                subSetCmb_EmpNm(cmbUserName_DI)
                            Else
                                MsgBox("ユーザー情報の削除に失敗しました。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.Title)
                            End If
                        Else
                            ' An unsaved row was never stored, so removing it from the grid is the
                            ' whole deletion.
                            MsgBox("ユーザー情報を削除しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                            dgv_UI.Rows.RemoveAt(e.RowIndex) '行の削除
                        End If
                    End If
                End If
            End If

            ' The open-authority dialog needs a registered user, so rows whose key column is still
            ' editable are refused.
            If e.ColumnIndex = dgv_UI.Columns("UI_Column5").Index Then

                If dgv_UI(colNoDataType, e.RowIndex).ReadOnly = False Then
                    MsgBox("ユーザーを登録していないため、開錠権限を登録できません。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.Title)
                    Exit Sub
                End If

                ' The row index and the form are handed over before ShowDialog, so the modal
                ' dialog already knows which row to edit and which form to read when it opens.
                frmSetOpenAuth.setSelectedIndex(e.RowIndex)
                frmSetOpenAuth.setFrm(Me)
                frmSetOpenAuth.ShowDialog()
            End If

        End If
    End Sub

    ''' <summary>
    ''' 更新ボタンクリックイベント
    ''' </summary>
    Private Sub btnUPD_UI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUPD_UI.Click

        ' Validation runs first. If it fails, no confirmation is shown. The combo boxes are
        ' refilled only after bUpdate_UI succeeds, so renamed users appear in every tab's list.
        If bInputChk_UI(Me) Then
            If MsgBoxResult.Ok = MsgBox("ユーザー情報を更新しますか？", MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Application.Info.Title) Then
                If bUpdate_UI(Me) Then
                    MsgBox("ユーザー情報を更新しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                    isUpdate_UI = True
                    subSetCmb_EmpNm(cmbUserName_HI)
                    subSetCmb_EmpNm(cmbUserName_UI)
                    subSetCmb_EmpNm(cmbUserName_DI)
                Else
                    MsgBox("ユーザー情報の更新に失敗しました。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.Title)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Excel出力ボタンクリックイベント
    ''' </summary>
    Private Sub btnOutputExcel_UI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutputExcel_UI.Click
        subOutputExcel_UI(Me)
    End Sub

    ''' <summary>
    ''' PaSoRi読込ボタン　クリックイベント
    ''' </summary>
    Private Sub btnReadPasori_UI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadPasori_UI.Click
        subReadPasori_UI(Me)
    End Sub

    ''' <summary>
    ''' 検索ボタンクリックイベント
    ''' </summary>
    Private Sub btnSearch_UI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch_UI.Click
        ' The change handler is detached while the search fills the grid. Without this, every
        ' loaded value would fire dgv_UI_CellValueChanged, flag its row "U" and could add blank
        ' rows. This method has no Handles clause, so it runs only while attached through
        ' AddHandler.
        RemoveHandler dgv_UI.CellValueChanged, AddressOf dgv_UI_CellValueChanged
        subSearch_UI(Me)
        AddHandler dgv_UI.CellValueChanged, AddressOf dgv_UI_CellValueChanged
    End Sub

    ''' <summary>
    ''' クリアボタンクリックイベント
    ''' </summary>
    Private Sub btnClear_UI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear_UI.Click
        RemoveHandler dgv_UI.CellValueChanged, AddressOf dgv_UI_CellValueChanged
        subClear_UI(Me)
        AddHandler dgv_UI.CellValueChanged, AddressOf dgv_UI_CellValueChanged
    End Sub

    ''' <summary>
    ''' オプションボタン　クリックイベント
    ''' </summary>
    Private Sub btnOption_UI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOption_UI.Click
        If pnlOption_UI.Visible = False Then
            pnlOption_UI.Visible = True
            btnOption_UI.Text = "－"
        Else
            pnlOption_UI.Visible = False
            btnOption_UI.Text = "＋"
        End If
    End Sub

    ''' <summary>
    ''' セル　値変更イベント
    ''' </summary>
    Private Sub dgv_UI_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        ' The handler writes cells itself: column 13, column 12 and the new row's columns 7 and 9.
        ' It detaches itself so those writes do not re-enter it, and it reattaches at the end.
        RemoveHandler dgv_UI.CellValueChanged, AddressOf dgv_UI_CellValueChanged

        Dim colNoDataType As Integer

        ' Changes to hidden columns are ignored, so values the code stores in hidden cells do not
        ' flag the row.
        If e.RowIndex >= 0 AndAlso dgv_UI(e.ColumnIndex, e.RowIndex).Visible = True Then

            ' This applies to both saved and new rows. Changing column 1 or column 5 empties
            ' column 13.
            If e.ColumnIndex = 1 Or e.ColumnIndex = 5 Then
                '氏名・ID 再入力時に開錠権限をクリア
                dgv_UI(13, e.RowIndex).Value = ""
            End If

            ' データごとの列番号設定
            Select Case tSysInfo.DataType
                Case 0, 2
                    colNoDataType = 1
                Case Else
                    colNoDataType = 5
            End Select


            ' A saved row becomes "U" on any visible change. A new row becomes "I" only on its
            ' first change, which also appends a blank row. For example, with 5 rows, typing in
            ' row index 4 flags it "I", makes RowCount 6, and sets columns 7 and 9 of row index 5
            ' to 0. A second edit of row index 4 finds "I" already and adds nothing.
            If dgv_UI(colNoDataType, e.RowIndex).ReadOnly = True Then
                dgv_UI(12, e.RowIndex).Value = "U"
            Else
                If dgv_UI(12, e.RowIndex).Value = "" Then
                    dgv_UI(12, e.RowIndex).Value = "I"
                    dgv_UI.RowCount = dgv_UI.RowCount + 1

                    '開錠権限クリア・利用可否設定
                    dgv_UI(7, dgv_UI.RowCount - 1).Value = 0
                    dgv_UI(9, dgv_UI.RowCount - 1).Value = 0
                End If
            End If

        End If

        AddHandler dgv_UI.CellValueChanged, AddressOf dgv_UI_CellValueChanged

    End Sub

    ''' <summary>
    ''' セルに連番を設定
    ''' </summary>
    Private Sub dgv_UI_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgv_UI.CellPainting
        ' Same row-number painting as the history grid. The header shows RowIndex + 1,
        ' right-aligned inside a 2-pixel margin.
        If e.ColumnIndex < 0 And e.RowIndex >= 0 Then
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            Dim rect As Rectangle = e.CellBounds
            rect.Inflate(-2, -2)
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString, e.CellStyle.Font, rect, e.CellStyle.ForeColor, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' セルフォーカスイベント
    ''' </summary>
    Private Sub dgv_UI_CellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_UI.CellEnter

        ' colNo and rowNo are shared form fields. The KeyPress filters read colNo to decide which
        ' keys to block.
        colNo = e.ColumnIndex
        rowNo = e.RowIndex

        ' The IME mode follows the column's content. Columns 1 and 8 disable the IME for codes and
        ' locker numbers. Column 2 turns it on for names. Column 6 forces katakana for the
        ' reading. Column 10 uses hiragana. Unlisted columns leave the IME as it is.
        Select Case e.ColumnIndex
            Case 1  'IDm[UID]
                dgv_UI.ImeMode = ImeMode.Disable
            Case 2  '氏名
                dgv_UI.ImeMode = ImeMode.On
            Case 5  'ID
                dgv_UI.ImeMode = ImeMode.Off
            Case 6  'フリガナ

                dgv_UI.ImeMode = ImeMode.Katakana
            Case 8  'ロッカー番号
                dgv_UI.ImeMode = ImeMode.Disable
            Case 10 '有効期限
                dgv_UI.ImeMode = ImeMode.Hiragana

            Case Else
                dgv_UI.ImeMode = ImeMode.NoControl
        End Select

    End Sub

#End Region

#Region "扉情報操作"

    ''' <summary>
    ''' セルエディットイベント
    ''' </summary>
    Private Sub dgv_DI_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgv_DI.EditingControlShowing
        ' Same attach-and-detach scheme as the user grid, using TextEditCtrl_DI and CellEndEdit
        ' below.
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            TextEditCtrl_DI = DirectCast(e.Control, DataGridViewTextBoxEditingControl)
            AddHandler TextEditCtrl_DI.KeyPress, AddressOf Me.TextEditCtrl_DI_KeyPress
        End If
    End Sub

    ''' <summary>
    ''' TextBoxに入力されるキー入力を制限します。
    ''' </summary>
    ''' <param name="sender">イベントの発生元オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub TextEditCtrl_DI_KeyPress(ByVal sender As Object, ByVal e As Windows.Forms.KeyPressEventArgs)
        ' Only column 1, the door number, is limited to digits and backspace.
        Select Case colNo
            Case 1
                Select Case e.KeyChar
                    Case ControlChars.Back
                    Case "0"c To "9"c
                    Case Else
                        e.Handled = True
                End Select
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' セルエディットイベント
    ''' </summary>
    Private Sub dgv_DI_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_DI.CellEndEdit
        ' Harmless when no text cell has been edited. The same control may be reused for the next
        ' edit.
        If Not TextEditCtrl_DI Is Nothing Then
            RemoveHandler TextEditCtrl_DI.KeyPress, AddressOf Me.TextEditCtrl_DI_KeyPress
        End If
    End Sub

    ''' <summary>
    ''' ボタンクリックイベント
    ''' </summary>
    Private Sub dgv_DI_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_DI.CellContentClick

        ' In the door grid the key is always column 1 and the change flag is column 11, whatever
        ' the data type.
        If e.RowIndex <> -1 Then
            If e.ColumnIndex = dgv_DI.Columns("DI_Column1").Index Then

                ' An editable door number with an empty flag is the blank bottom row, so the click
                ' is ignored.
                If dgv_DI(1, e.RowIndex).ReadOnly = False And dgv_DI(11, e.RowIndex).Value = "" Then
                    Exit Sub
                End If

                If MsgBoxResult.Ok = MsgBox("扉番号:　　　　　　[" & dgv_DI(1, e.RowIndex).Value & "]" & vbCrLf & _
                                            "の扉情報を削除しますか？", _
                                            MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Application.Info.Title) Then

                    If dgv_DI(1, e.RowIndex).ReadOnly = True Then
                        ' The door number is converted to Integer for bDelete_DI. The row is
                        ' removed only when the delete reports success.
                        If bDelete_DI(CInt(dgv_DI(1, e.RowIndex).Value)) Then
                            MsgBox("扉情報を削除しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                            dgv_DI.Rows.RemoveAt(e.RowIndex)  '行の削除
                            isUpdate_DI = True
                            ' Door-number lists on the history, user and door tabs are refilled so
                            ' the deleted door disappears from all of them.
                            subSetCmb_DoorNo(cmbDoorNo_HI)
                            subSetCmb_DoorNo(cmbDoorNo_UI)
                            subSetCmb_DoorNo(cmbDoorNo_DI)
                        Else
                            MsgBox("扉情報の削除に失敗しました。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.Title)
                        End If
                    Else
                        ' A door row that was never saved is only removed from the grid.
                        MsgBox("扉情報を削除しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                        dgv_DI.Rows.RemoveAt(e.RowIndex) '行の削除
                    End If
                End If
            End If

            If e.ColumnIndex = dgv_DI.Columns("DI_Column6").Index Then

                ' Open authority for a door needs the door to be registered first. After the
                ' check, the row and form are passed to frmSetOpenAuth2 before it opens modally.
                If dgv_DI(1, e.RowIndex).ReadOnly = False Then
                    MsgBox("扉を登録していないため、開錠権限を登録できません。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.Title)
                    Exit Sub
                End If

                frmSetOpenAuth2.setSelectedIndex(e.RowIndex)
                frmSetOpenAuth2.setFrm(Me)
                frmSetOpenAuth2.ShowDialog()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Excel出力ボタンクリックイベント
    ''' </summary>
    Private Sub btnOutputExcel_DI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutputExcel_DI.Click
        subOutputExcel_DI(Me)
    End Sub

    ''' <summary>
    ''' CSV出力ボタンクリックイベント
    ''' </summary>
    Private Sub btnOutputCsv_DI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutputCsv_DI.Click
        ' Unlike the other output routines, this one takes no form argument.
        subOutputCsv()
    End Sub

    ''' <summary>
    ''' CSV取込ボタン　クリックイベント
    ''' </summary>
    Private Sub btnInputCsv_DI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInputCsv_DI.Click
        ' The grid is reloaded only when the import reports success, with the change handler
        ' detached so imported rows are not flagged "U".
        If subInputCsv() Then
            RemoveHandler dgv_DI.CellValueChanged, AddressOf dgv_DI_CellValueChanged
            subSearch_DI(Me)
            AddHandler dgv_DI.CellValueChanged, AddressOf dgv_DI_CellValueChanged
        End If

    End Sub

    ''' <summary>
    ''' 検索ボタンクリックイベント
    ''' </summary>
    Private Sub btnSearch_DI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch_DI.Click
        ' Detached during the search for the same reason as on the user tab.
        ' dgv_DI_CellValueChanged has no Handles clause.
        RemoveHandler dgv_DI.CellValueChanged, AddressOf dgv_DI_CellValueChanged
        subSearch_DI(Me)
        AddHandler dgv_DI.CellValueChanged, AddressOf dgv_DI_CellValueChanged
    End Sub

    ''' <summary>
    ''' クリアボタンクリックイベント
    ''' </summary>
    Private Sub btnClear_DI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear_DI.Click
        subClear_DI(Me)
    End Sub

    ''' <summary>
    ''' 更新ボタンクリックイベント
    ''' </summary>
    Private Sub btnUpd_DI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpd_DI.Click
        ' Validate, confirm, update, then refill the door-number lists on all three tabs. Each
        ' failure stops the chain at its own step.
        If bInputChk_DI(Me) Then
            If MsgBoxResult.Ok = MsgBox("扉情報を更新しますか？", MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Application.Info.Title) Then
                If bUpdate_DI(Me) Then
                    MsgBox("扉情報を更新しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                    isUpdate_DI = True
                    subSetCmb_DoorNo(cmbDoorNo_HI)
                    subSetCmb_DoorNo(cmbDoorNo_UI)
                    subSetCmb_DoorNo(cmbDoorNo_DI)
                Else
                    MsgBox("扉情報の更新に失敗しました。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.Title)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' オプションボタン　クリックイベント
    ''' </summary>
    Private Sub btnOption_DI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOption_DI.Click
        ' Same panel toggle as the other tabs: "－" while open, "＋" while closed.
        If pnlOption_DI.Visible = False Then
            pnlOption_DI.Visible = True
            btnOption_DI.Text = "－"
        Else
            pnlOption_DI.Visible = False
            btnOption_DI.Text = "＋"
        End If
    End Sub

    ''' <summary>
    ''' セル値変更イベント
    ''' </summary>
    Private Sub dgv_DI_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        ' Same flagging as the user grid, without clearing authority or setting defaults. A saved
        ' row becomes "U", and the first edit of a new row becomes "I" and appends a blank row.
        ' The handler detaches itself while writing column 11 and RowCount.
        RemoveHandler dgv_DI.CellValueChanged, AddressOf dgv_DI_CellValueChanged

        If e.RowIndex >= 0 AndAlso dgv_DI(e.ColumnIndex, e.RowIndex).Visible = True Then

            If dgv_DI(1, e.RowIndex).ReadOnly = True Then
                dgv_DI(11, e.RowIndex).Value = "U"
            Else
                If dgv_DI(11, e.RowIndex).Value = "" Then
                    dgv_DI(11, e.RowIndex).Value = "I"
                    dgv_DI.RowCount = dgv_DI.RowCount + 1
                End If
            End If

        End If

        AddHandler dgv_DI.CellValueChanged, AddressOf dgv_DI_CellValueChanged
    End Sub

    ''' <summary>
    ''' セルに連番を設定
    ''' </summary>
    Private Sub dgv_DI_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgv_DI.CellPainting
        ' Same 1-based row-number painting as the other grids.
        If e.ColumnIndex < 0 And e.RowIndex >= 0 Then
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            Dim rect As Rectangle = e.CellBounds
            rect.Inflate(-2, -2)
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString, e.CellStyle.Font, rect, e.CellStyle.ForeColor, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' セルフォーカスイベント
    ''' </summary>
    Private Sub dgv_DI_CellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_DI.CellEnter

        colNo = e.ColumnIndex
        rowNo = e.RowIndex

        ' Door number, IDm/UID/ID and FCUID columns disable the IME. The IP address and port
        ' columns turn it off. The door type column turns it on.
        Select Case e.ColumnIndex

            Case 1  '扉番号
                dgv_DI.ImeMode = ImeMode.Disable
            Case 2  '扉種別
                dgv_DI.ImeMode = ImeMode.On
            Case 6  'IDm,UID, ID
                dgv_DI.ImeMode = ImeMode.Disable
            Case 7  'IPアドレス
                dgv_DI.ImeMode = ImeMode.Off
            Case 8  'ポート番号
                dgv_DI.ImeMode = ImeMode.Off
            Case 9  'FCUID
                dgv_DI.ImeMode = ImeMode.Disable

            Case Else
                dgv_DI.ImeMode = ImeMode.NoControl
        End Select
    End Sub

#End Region


#Region "時計操作"

    ''' <summary>
    ''' 時刻設定ボタン
    ''' </summary>
    Private Sub btnSetting_TS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetting_TS.Click
        ' Nothing is sent for an empty grid. The current row index is passed as a Short together
        ' with the time-choice radio button and the date and time boxes, so subClockSet can read
        ' which time to set.
        If dgv_TS.RowCount > 0 Then
            subClockSet(Me, CShort(dgv_TS.CurrentCell.RowIndex), rbtnSelectTime1_TS, txtDate_TS, txtTime_TS)
        End If
    End Sub

    ''' <summary>
    ''' チェック時イベント
    ''' </summary>
    Private Sub rbtnSelectTime_1_TS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnSelectTime1_TS.CheckedChanged
        ' The date and time boxes are usable only while the first time option is checked. Leaving
        ' that option disables and empties them, so no earlier entry remains in them.
        If rbtnSelectTime1_TS.Checked = True Then
            txtDate_TS.Enabled = True
            txtTime_TS.Enabled = True
        Else
            txtDate_TS.Enabled = False
            txtTime_TS.Enabled = False
            txtDate_TS.Text = ""
            txtTime_TS.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' セルに連番を設定
    ''' </summary>
    Private Sub dgv_TS_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgv_TS.CellPainting
        ' Same row-number header painting as the other grids.
        If e.ColumnIndex < 0 And e.RowIndex >= 0 Then
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            Dim rect As Rectangle = e.CellBounds
            rect.Inflate(-2, -2)
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString, e.CellStyle.Font, rect, e.CellStyle.ForeColor, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
            e.Handled = True
        End If
    End Sub

#End Region

End Class
