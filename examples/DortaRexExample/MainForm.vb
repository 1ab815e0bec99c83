Imports DortaRex

''' <summary>
''' DortaRex の使用例: パラメーター、ユーザーID一覧、ログを一時フォルダーに保存して読み戻し、
''' パラメーターをプロパティグリッドに、ログを一覧に表示します。
''' </summary>
Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Each of the three data sets is built, saved to CSV in the temp folder, then loaded into a
    ''' new object. Only the loaded copies reach the form, so what is shown has gone through the
    ''' files.
    ''' </summary>
    Shared Sub Main()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "DortaRexExample")
        ' CreateDirectory does nothing if the folder already exists, so repeated runs reuse it.
        Directory.CreateDirectory(folder)

        ' パラメーター
        Dim param As New CtrlParam
        param.KeyOpenTime = 7000
        ' RecordLogType is a flag value, and Or combines card and key logging in one setting.
        param.RecordLogType = LogType.Card Or LogType.Key
        param.SaveCsv(Path.Combine(folder, "param.csv"))
        Dim loadedParam As New CtrlParam
        loadedParam.LoadCsv(Path.Combine(folder, "param.csv"))

        ' ユーザーID一覧
        Dim users As New UserId
        users.LastUpdate = DateTime.Now
        ' The last argument matches the number of colon-separated bytes in each ID: eight for the
        ' first card and four for the second.
        users.Items.Add(New UserIdItem(New Cardid("01:02:03:04:05:06:07:08"), IdMode.FelicaId, 8))
        users.Items.Add(New UserIdItem(New Cardid("A1:B2:C3:D4"), IdMode.MifareId, 4))
        users.SaveCsv(Path.Combine(folder, "userid.csv"))
        Dim loadedUsers As New UserId
        loadedUsers.LoadCsv(Path.Combine(folder, "userid.csv"))

        ' ログ
        Dim log As New Log
        log.LastUpdate = DateTime.Now
        ' IdSize 8 matches the eight-byte card ID used in the first log entry.
        log.CtrlParam.IdSize = 8
        log.Items.Add(New LogItem With {.DateTime = DateTime.Now.AddMinutes(-5), .Cardid = New Cardid("01:02:03:04:05:06:07:08"), _
            .Number = LogNumber.CardOK, .CardType = LogCardType.User, .KeyStatus = KeyStatus.Open})
        ' Fields that are not set keep their defaults, so only the first entry carries a card ID.
        log.Items.Add(New LogItem With {.DateTime = DateTime.Now.AddMinutes(-4), .Number = LogNumber.DoorOpen})
        log.Items.Add(New LogItem With {.DateTime = DateTime.Now.AddMinutes(-3), .Number = LogNumber.DoorClose, _
            .KeyStatus = KeyStatus.Close})
        log.SaveCsv(Path.Combine(folder, "log.csv"))
        Dim loadedLog As New Log
        loadedLog.LoadCsv(Path.Combine(folder, "log.csv"))

        ' Visual styles must be enabled before the first form is created and run.
        Application.EnableVisualStyles()
        Application.Run(New MainForm(loadedParam, loadedUsers, loadedLog))
    End Sub

    Sub New(ByVal param As CtrlParam, ByVal users As UserId, ByVal log As Log)
        ' The counts come from the loaded copies, so they show what the CSV files returned.
        Text = String.Format("DortaRex 使用例 - ユーザーID {0} 件 / ログ {1} 件", users.Items.Count, log.Items.Count)
        Size = New Size(1000, 600)
        Dim split As New SplitContainer With {.Dock = DockStyle.Fill}
        split.Panel1.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = param})
        ' Log.Items は並べ替え可能な PropSortBindingList なので、列見出しのクリックで並べ替えできます。
        split.Panel2.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, _
            .AllowUserToAddRows = False, .DataSource = log.Items})
        Controls.Add(split)
        ' This is set after the container is docked into the form, so the 380-pixel left panel for
        ' the parameters falls within the container's width.
        split.SplitterDistance = 380
    End Sub
End Class
