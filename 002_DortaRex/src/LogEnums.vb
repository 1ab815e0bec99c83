Option Strict On
Option Explicit On

Imports System.Windows.Forms

''' <summary> ログカードタイプ </summary>
Public Enum LogCardType As Byte
    ''' <summary>
    ''' Zero is the default of any LogCardType field or of Nothing converted to it, so a card type
    ''' that was never set reads as None.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Each member carries an explicit number, so inserting or reordering members must leave these
    ''' values unchanged. The enum has no Flags attribute, so a value names exactly one card type.
    ''' Combining values gives a different member: Delete Or Log is 1 Or 2 = 3, which reads as
    ''' Registration.
    ''' </summary>
    Delete = 1
    Log = 2
    Registration = 3
    Communication = 4
    Construction = 5
    User = 6
    ''' <summary>
    ''' UserMifare has its own code, separate from User. The Byte backing type allows further codes
    ''' only up to 255.
    ''' </summary>
    UserMifare = 7
End Enum

''' <summary> ログタイプ </summary>
<System.Flags()> _
<System.ComponentModel.TypeConverter(GetType(EnumDisplayNameConverter))> _
Public Enum LogType As Byte

    ''' <summary> 未定義 </summary>
<EnumDisplayName("未定義")> _
    None = &H0

    ''' <summary> システム </summary>
<EnumDisplayName("システム")> _
    System = &H1

    ''' <summary> カード関係 </summary>
<EnumDisplayName("カード")> _
    Card = &H2

    ''' <summary> 鍵関係 </summary>
<EnumDisplayName("鍵")> _
    Key = &H4

    ''' <summary> 扉関係 </summary>
<EnumDisplayName("扉")> _
    Door = &H8

    ''' <summary> その他 </summary>
<EnumDisplayName("その他")> _
    Other = &H10
End Enum

''' <summary> ログナンバー </summary>
Public Enum LogNumber As UInt16

    ''' <summary> 未定義 </summary>
    None = &H0

    ''' <summary> BIOS: リアルタイムクロックの初期化が必要です </summary>
    BiosReqInitRtc = &H1
    ''' <summary> BIOS: 日付・時刻の設定が必要です </summary>
    BiosDateAndTimeSetting = &H2
    ''' <summary> BIOS: システムにエラーが発生しています </summary>
    BiosHardwareError = &H3

    ''' <summary> システムブート </summary>
    SystemBoot = &H100
    ''' <summary> 利用者IDの登録完了 </summary>
    RegistUserIdOK = &H101
    ''' <summary> 利用者IDの削除完了 </summary>
    DeleteUserIdOK = &H102
    ''' <summary> 登録キー（会社キー）の書込み完了 </summary>
    RegistCompanyCodeOK = &H103
    ''' <summary> ログ書込み完了 </summary>
    LogWriteOK = &H104
    ''' <summary> ログクリア完了 </summary>
    LogClear = &H105
    ''' <summary> 利用者ID情報のクリア完了 </summary>
    UserIdClear = &H106
    ''' <summary> パラメータ初期化完了 </summary>
    ParamInit = &H107
    ''' <summary> 日付・時刻の設定 </summary>
    DateAndTimeUpdate = &H108
    ''' <summary> ファームウェアの更新完了 </summary>
    FirmwareUpdate = &H109
    ''' <summary> フラッシュメモリのフォーマット完了 </summary>
    FlashFormatOK = &H10A
    ''' <summary> ベンダログのクリア完了 </summary>
    VendorLogClear = &H10B

    ''' <summary> カードの認証OK </summary>
    CardOK = &H200
    ''' <summary> カードの認証NG </summary>
    CardNG = &H201
    ''' <summary> カードのタイムアウト </summary>
    CardTimeout = &H202

    ''' <summary> 施錠状態から開錠状態への移行 </summary>
    KeyOpen = &H400
    ''' <summary> 開錠状態から施錠状態への移行 </summary>
    KeyClose = &H401
    ''' <summary> 開錠のタイムアウト </summary>
    KeyOpenTimeout = &H402
    ''' <summary> 施錠のタイムアウト </summary>
    KeyCloseTimeout = &H403

    ''' <summary> 扉開 </summary>
    DoorOpen = &H800
    ''' <summary> 扉閉 </summary>
    DoorClose = &H801

    ''' <summary> メモリの確保が行えませんでした </summary>
    ErrNoMemory = &H1000
    ''' <summary> フラッシュメモリへの書込みができませんでした </summary>
    ErrFlashWrite = &H1001
    ''' <summary> フラッシュメモリへの読込みができませんでした </summary>
    ErrFlashRead = &H1002
    ''' <summary> 利用者IDが見つかりませんでした </summary>
    ErrUserIdNotFound = &H1003
    ''' <summary> 登録キー（会社キー）が正しくありません </summary>
    ErrCompanyCode = &H1004
    ''' <summary> フラッシュメモリのフォーマットができませんでした </summary>
    ErrFlashFormat = &H1005
    ''' <summary> WAKEUP回路による起動中の扉開操作を検知できませんでした </summary>
    ErrWakeupDoorOpen = &H1006
    ''' <summary> WAKEUP回路による起動中の扉閉操作を検知できませんでした </summary>
    ErrWakeupDoorClose = &H1007
    ''' <summary> WAKEUP回路による起動中の扉開時間を検知できませんでした </summary>
    ErrWakeupDoorOpenDuration = &H1008
    ''' <summary> WAKEUP回路の状態を取得できませんでした </summary>
    ErrWakeupModeRead = &H1009
    ''' <summary> ソレノイドの充電が完了していませんでした（警告） </summary>
    ErrSolenoidChargeWarning = &H100A
    ''' <summary> ソレノイドの充電が完了していませんでした </summary>
    ErrSolenoidChargeError = &H100B
    ''' <summary> 書込み後の読込み検証でエラーが発生しました </summary>
    ErrWriteValidation = &H100C
    ''' <summary> BIOS上のパラメータが異常です </summary>
    ErrBiosParameter = &H100D
    ''' <summary> カードの読込み電圧エラー </summary>
    ErrCardReadVoltageError = &H100E

    ''' <summary> 未定義 </summary>
    ErrUndefine = &H1FFF
End Enum
