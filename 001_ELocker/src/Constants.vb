''' <summary>
''' Gathers the values shared across the program in one module: the process exit codes, byte sizes
''' for card IDs, serial numbers, crypt keys, IVs and certificate codes, list sizes, date bounds and
''' baud-rate lists. Being Friend, its members can be used without qualification anywhere in the
''' same assembly but not from outside it.
''' </summary>
Friend Module Constants
    ''' <summary>
    ''' Backed by Integer so the hex-valued group, which runs well above 255, fits alongside the
    ''' small command-line codes.
    ''' </summary>
    Public Enum ExitCode As Integer
        'コマンドライン終了コード
        Success = 0                         '処理が正常終了
        ParamFileNotFound = 1               'パラメータファイルの検索に失敗
        ParamFileAccessError = 2            'パラメータファイルの操作に失敗
        ParamFileInvalidParameter = 3       'パラメータファイル内容が不正
        ParamFileInvalidMode = 4            'パラメータファイル映像モードが不正
        ComInvalidOpen = 17                 'ＣＯＭポートが設定されていない
        ComNotEstablish = 18                'パソコンとの接続が確立していない
        ComSettingError = 19                'ＣＯＭポート設定エラー
        ComTimeout = 20                     '送受信がタイムアウト
        ComError = 21                       '送受信目的のコマンドエラー
        ''' <summary>
        ''' Bracketed because Error is a Visual Basic keyword; 143 stands apart from the 1 to 21
        ''' range above.
        ''' </summary>
        [Error] = 143                       'その他のエラー(Error=143と強制)


        'E-Locker終了コード
        'Retun終了コード
        GetUserLogCanceled = &H1001         '入退室記録読み込みキャンセル
        ''' <summary>
        ''' Each value here is distinct, so a returned code maps back to exactly one cancelled or
        ''' failed operation.
        ''' </summary>
        ClearUserLogCanceled = &H1002       '入退室記録消去キャンセル
        GetUserIdCanceled = &H1011          'ユーザーID読み込みキャンセル
        SetDateAndTimeCanceled = &H2001     '時刻合わせキャンセル
        SetUserIdCanceled = &H3201          '登録書き込みキャンセル
        GetUserIdSettingCanceled = &H4001   '設定項目読み込みキャンセル
        SetUserIdSettingCanceled = &H4101   '設定項目書き込みキャンセル
        InitializeParamCanceled = &H5001    '初期化キャンセル
        InitializeParamError = &H5002       '初期化エラー
    End Enum

    ''' <summary>
    ''' Sixteen bytes matches constIdSizeCustomId, the largest of the three ID sizes below, so a
    ''' buffer of this size holds any of them.
    ''' </summary>
    Public Const constBytesOfCardid As Integer = 16                                                         'カードＩＤのサイズ
    Public Const constUserIdListSize As Integer = 1000                                                      'ユーザーＩＤシートの範囲
    '<BINDING_UserInfoReg>ユーザーＩＤと登録者情報の対応表の範囲
    Public constDateBase As DateTime = New DateTime(2000, 1, 1, 0, 0, 0)                                                                        '基準日時(00/01/01 0:0:0)
    ''' <summary>
    ''' These are fields, not Const, assigned at initialisation.
    ''' </summary>
    Public constDateLimit As DateTime = New DateTime(2099, 12, 31, 23, 59, 59)                                                                       '制限日時(99/12/31 23:59:59)
    '</BINDING_UserInfoReg>

    Public Const constBytesOfSerialNumber As Integer = 16                                                   'シリアルナンバーのサイズ
    '<BINDING_Signature>電子証明書シートの範囲
    Public Const constBytesOfCryptKey As Integer = 8                                                        '暗号化キーのサイズ
    ''' <summary>
    ''' Key and IV are the same length, eight bytes each.
    ''' </summary>
    Public Const constBytesOfCryptIv As Integer = 8                                                         '初期化ベクトルのサイズ
    ''' <summary>
    ''' At 24 bytes the certificate code is three times the key length.
    ''' </summary>
    Public Const constBytesOfCertificateCode As Integer = 24                                                '証明コードのサイズ
    '</BINDING_Signature>

#Region "セキュレメでも使用している項目"
    ''暗号学的強度の高い乱数
    Public Const constPasswordChars As String = "1234567890abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
    '''暗号学的強度の高い乱数 一般文字のみ
    Public Const constSerialNumberChars As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"

    Public Const constUserIdSettings As Integer = 8
    ''' <summary>
    ''' A FeliCa IDm is 8 bytes and a Mifare ID here 4, so shorter IDs fill only part of a 16-byte
    ''' card ID.
    ''' </summary>
    Public Const constIdSizeFelicaIdm As Integer = 8
    Public Const constIdSizeMifareId As Integer = 4
    Public Const constIdSizeCustomId As Integer = 16
    ''' <summary>
    ''' Caps the number of certificate password attempts at three.
    ''' </summary>
    Public Const constCertPassRetry As Integer = 3

    'Autoモードのボーレート値一覧
    Public ReadOnly AutoBaudRate() As Integer = {9600, 38400, 19200, 57600}
    'User_Mifare_ID機能のバージョン
    Public ReadOnly VerUserMifareId As System.Version = New System.Version("2.11")
#End Region
End Module
