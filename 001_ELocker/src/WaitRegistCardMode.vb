''' <summary>
''' Read/write parity flips after SetDateAndTimeNow (4), so test modes by name, not odd/even.
''' </summary>
Public Enum WaitRegistCardMode
    GetUserId = 0           'ユーザID読込
    SetUserId = 1           'ユーザIDを書込
    GetDateAndTime = 2      '日時読み込み
    SetDateAndTime = 3      '日時書込
    SetDateAndTimeNow = 4   '現在時刻を設定
    GetCtrlParam = 5        '操作制御モード読込
    SetCtrlParam = 6        '操作制御モード書込
    GetUserIdSetting = 7    '設定項目読み込み
    SetUserIdSetting = 8    '設定項目書き込み
    InitializeParam = 9     '初期化の実行
End Enum
