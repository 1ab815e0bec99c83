' Sets up and guards the main maintenance form. On load it fills two COM-port combo boxes,
' restores their values from two config files, runs each tab's init routine, relabels captions and
' grid headers by data type, and only then wires the grid CellValueChanged handlers. The Exit
' button and the closing path both go through bAllTabUpdateCheck, which scans three grids for
' pending edits and asks before ending the process. Tab switching reloads the UI or DI grid when
' the other tab's update flag is set. Changing either port combo enables btnUpdPort, which saves
' through bUpdateIni.
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        Me.Text = My.Application.Info.ProductName & " Ver." & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision

        ' Index 0 is a blank item with value -1, so SelectedIndex 0 means "no port";
        ' btnUpdPort_Click rejects it.
        cmbUsbPort.Items.Add(New VB6.ListBoxItem("", -1))
        cmbInfraredPort.Items.Add(New VB6.ListBoxItem("", -1))
        For i = 0 To 24
            ' Arithmetic binds tighter than &, so i = 0 gives "COM1" with value 0, and i = 24
            ' gives "COM25" with value 24.
            cmbUsbPort.Items.Add(New VB6.ListBoxItem("COM" & i + 1, i))
            cmbInfraredPort.Items.Add(New VB6.ListBoxItem("COM" & i + 1, i))
        Next
        ' The USB port is restored by assigning Text from the XML config, the infrared port
        ' through gsSetCombobox from the INI file; both default to an empty string.
        cmbUsbPort.Text = stGetXml("E_Locker.My.MySettings", "SerialPortName", tSysInfo.AppPath & "Secu2\E_Locker.exe.config", "")
        gsSetCombobox(cmbInfraredPort, stGetIni("COMM", "PORT", tSysInfo.AppPath & "Secu1\E_Locker.ini", ""))

        subInit_UI(Me)
        subInit_HI(Me)                 'ユーザーからドアへの履歴情報初期化
        subInit_DI(Me)                              'ドアリレー情報初期化
        subInit_TS(Me)                              '時間帯区分情報初期化
        subInit_Set(Me)                             '社員・ドア設定情報初期化

        ' Cleared after the init calls so tab switching starts with no pending reload.
        isSearch_UI = False
        isSearch_DI = False
        isUpdate_UI = False
        isUpdate_DI = False

        Call subSetDataTypeLbl()


        ' For iAuth = 1, tabs 1 to 4 are disabled and blanked, and tabControl_Selecting then
        ' cancels selecting a disabled page.
        If iAuth = 1 Then '一般
            For i = 1 To 4
                tabControl.TabPages(i).Enabled = False
                tabControl.TabPages(i).Text = ""
            Next i
        End If

        subOutputLog("メニュー表示。", 0)

        '各データグリッドビュの値が変わったとき
        AddHandler dgv_UI.CellValueChanged, AddressOf Me.dgv_UI_CellValueChanged
        ' Handlers are attached only after the init routines, so filling the grids during load
        ' does not raise them.
        AddHandler dgv_DI.CellValueChanged, AddressOf Me.dgv_DI_CellValueChanged
        AddHandler dgv_SET.CellValueChanged, AddressOf Me.dgv_SET_CellValueChanged

        ' Disabled last because restoring the combos above may raise SelectedIndexChanged, which
        ' enables it.
        btnUpdPort.Enabled = False
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' End stops the process at once, so FormClosing does not ask a second time.
        If bAllTabUpdateCheck() Then

            'システムを終了しました。
            subOutputLog("システムを終了しました。", 0)

            End
        End If
    End Sub

    ''' <summary>
    ''' Only ApplicationExitCall, None, and a UserClosing that passes the stack check reach the
    ''' unsaved-edit prompt; every other reason returns without cancelling, so the close goes ahead.
    ''' </summary>
    Private Sub FrmMain_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        ' Captured with file info so the UserClosing case can read the method name of a fixed
        ' caller frame.
        Dim stackTrace As New System.Diagnostics.StackTrace(True)

        Select Case UnloadMode

            Case CloseReason.ApplicationExitCall

            Case CloseReason.FormOwnerClosing
                Exit Sub

            Case CloseReason.MdiFormClosing
                Exit Sub

            Case CloseReason.None

            Case CloseReason.TaskManagerClosing
                Exit Sub

            Case CloseReason.WindowsShutDown
                Exit Sub

            ' When frame 7 is CallWindowProc, the close goes on to the prompt; otherwise the sub
            ' returns and the close proceeds unprompted.
            Case CloseReason.UserClosing
                'CloseReasonのユーザーの操作端末を閉じようとした場合Cancel
                If stackTrace.GetFrame(7).GetMethod().Name = "CallWindowProc" Then
                Else
                    'テストPCログオフ時に無視
                    Exit Sub
                End If

        End Select

        If bAllTabUpdateCheck() Then

            'システムを終了しました。
            subOutputLog("システムを終了しました。", 0)

            End
        Else
            ' Setting eventArgs.Cancel keeps the form open when the user declines at the prompt.
            Cancel = True
            eventArgs.Cancel = Cancel
        End If

    End Sub

    Private Sub tabControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabControl.SelectedIndexChanged

        Select Case tabControl.SelectedIndex
            Case 0

            Case 1
                ' Reloads the UI grid only if a search was already run and door data changed
                ' since. The handler is detached so the reload is not taken as user edits, and
                ' isUpdate_DI is cleared either way.
                If isSearch_UI And isUpdate_DI Then

                    RemoveHandler dgv_UI.CellValueChanged, AddressOf Me.dgv_UI_CellValueChanged '一時 イベント無視
                    subSearch_UI(Me)
                    AddHandler dgv_UI.CellValueChanged, AddressOf Me.dgv_UI_CellValueChanged
                End If
                isUpdate_DI = False

            Case 2
                ' Mirror of tab 1: the DI grid reloads after UI changes, with its handler
                ' suspended during subSearch_DI.
                If isSearch_DI And isUpdate_UI Then

                    RemoveHandler dgv_DI.CellValueChanged, AddressOf Me.dgv_DI_CellValueChanged '一時 イベント無視
                    subSearch_DI(Me)
                    AddHandler dgv_DI.CellValueChanged, AddressOf Me.dgv_DI_CellValueChanged
                End If
                isUpdate_UI = False
                ' CSV buttons on the DI tab follow blnShowCsv each time the tab is shown.
                btnOutputCsv_DI.Visible = blnShowCsv
                btnInputCsv_DI.Visible = blnShowCsv

            Case 3
                ' Tab 3 is reinitialised on every visit, not only at load.
                subInit_TS(Me)

            Case 4

        End Select
    End Sub

    ''' <summary>
    ''' Cancels the change whenever the page at SelectedIndex is disabled.
    ''' </summary>
    Private Sub tabControl_Selecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tabControl.Selecting

        If tabControl.TabPages(tabControl.SelectedIndex).Enabled = False Then
            e.Cancel = True
        End If
    End Sub


    ''' <summary>
    ''' Checks one marker column per grid: 12 in dgv_UI, 11 in dgv_DI, 6 in dgv_SET. The first grid
    ''' with a non-empty cell sets the code, so only one prompt appears, with priority UI, then DI,
    ''' then SET. A Nothing cell compares equal to "" under late-bound comparison and counts as
    ''' unchanged.
    ''' </summary>
    Private Function bAllTabUpdateCheck() As Boolean

        Dim blnResult As Boolean = False

        Dim strCondition As String = ""

        Dim RowIndex As Integer

        '
        '各タブの更新内容を確認
        '

        '社員

        For RowIndex = 0 To dgv_UI.RowCount - 1
            If dgv_UI.Item(12, RowIndex).Value <> "" Then
                strCondition = "1"
                Exit For

            End If
        Next

        '扉
        If strCondition = "" Then
            For RowIndex = 0 To dgv_DI.RowCount - 1
                If dgv_DI.Item(11, RowIndex).Value <> "" Then
                    strCondition = "2"
                    Exit For

                End If
            Next
        End If

        '設定
        If strCondition = "" Then
            For RowIndex = 0 To dgv_SET.RowCount - 1
                If dgv_SET.Item(6, RowIndex).Value <> "" Then
                    strCondition = "3"
                    Exit For

                End If
            Next
        End If

        ' With no pending edits the result is True; otherwise it is True only when the user
        ' presses OK.
        If strCondition <> "" Then

            Select Case strCondition
                Case "1"
                    '-------------------------------------------------------------------------
                    '   確認メッセージ出力
                    '-------------------------------------------------------------------------
                    If MsgBoxResult.Ok = MsgBox("ユーザー情報が変更されていますが終了してもよろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then
                        'OKの場合
                        blnResult = True

                    End If

                Case "2"
                    '-------------------------------------------------------------------------
                    '   確認メッセージ出力
                    '-------------------------------------------------------------------------
                    If MsgBoxResult.Ok = MsgBox("扉情報が変更されていますが終了してもよろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then
                        'OKの場合
                        blnResult = True

                    End If

                Case "3"
                    '-------------------------------------------------------------------------
                    '   確認メッセージ出力
                    '-------------------------------------------------------------------------
                    If MsgBoxResult.Ok = MsgBox("管理者情報が変更されていますが終了してもよろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then
                        'OKの場合
                        blnResult = True

                    End If

            End Select
        Else
            '更新情報なし
            blnResult = True

        End If

        Return blnResult

    End Function

    Private Sub cmbUsbPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbUsbPort.SelectedIndexChanged
        btnUpdPort.Enabled = True
    End Sub

    Private Sub cmbInfraredPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbInfraredPort.SelectedIndexChanged
        btnUpdPort.Enabled = True
    End Sub

    Private Sub btnUpdPort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdPort.Click


        ' Both combos must be past the blank entry; index 0 (blank) or -1 (none) triggers the
        ' warning.
        If cmbUsbPort.SelectedIndex <= 0 Or cmbInfraredPort.SelectedIndex <= 0 Then
            MsgBox("USBポートまたは赤外線ポートが未選択です。", MsgBoxStyle.Exclamation, My.Application.Info.Title)

        Else
            If MsgBoxResult.Ok = MsgBox("ポートの設定を変更しますか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Application.Info.Title) Then
                ' The button is disabled only on success, so a failed write can be retried without
                ' reselecting ports.
                If bUpdateIni(4, Me) Then '赤外線ポート設定ファイル更新
                    MsgBox("ポートの設定を変更しました。", MsgBoxStyle.Information, My.Application.Info.Title)
                    btnUpdPort.Enabled = False
                Else
                    MsgBox("ポートの設定の変更に失敗しました。", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps tSysInfo.DataType 0 to 4 onto three captions; any other value leaves them as they were.
    ''' strID is "ID" in every case. Example: DataType 2 sets strUSERID and strIDMUID to "UID", so
    ''' Label15 and Label3 read "UID:".
    ''' </summary>
    Private Sub subSetDataTypeLbl()
        Select Case tSysInfo.DataType
            Case 0 '0:IDm
                strUSERID = "IDm"
                strIDMUID = "IDm"
                strID = "ID"

            Case 1 'ID
                strUSERID = "ID"
                strIDMUID = "IDm"
                strID = "ID"

            Case 2 '2:UID 
                strUSERID = "UID"
                strIDMUID = "UID"
                strID = "ID"

            Case 3
                strUSERID = "ID"
                strIDMUID = "UID"
                strID = "ID"

            Case 4 '4:PUPI 
                strUSERID = "ID"
                strIDMUID = "PUPI"
                strID = "ID"

        End Select

        '社員
        Label15.Text = strUSERID & ":"
        '扉
        Label3.Text = strIDMUID & ":"

        '社員設定
        Label11.Text = strID & ":"
        '扉設定
        Label19.Text = strIDMUID & ":"
        '管理者操作
        Label34.Text = strID & ":"

        ' Column indices are fixed positions in each grid's layout and must match the designer
        ' column order.
        dgv_HI.Columns(3).HeaderText = strUSERID

        dgv_UI.Columns(1).HeaderText = strIDMUID
        dgv_UI.Columns(5).HeaderText = strID

        dgv_DI.Columns(4).HeaderText = strUSERID

    End Sub
End Class
