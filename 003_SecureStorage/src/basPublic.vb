' Holds the declarations shared across the program: ReadFelica.dll entry points, Win32 constants
' and structures for starting and waiting on a process, settings structures, and grid column
' indexes. One DLL call takes an INI path and a CSV path and returns a Boolean. Two others hand
' back the last error codes as three Shorts and the message as an ANSI string buffer. tSysInfo,
' tSSFCInfo, the encryption strings, the auth level and the search/update flags are module fields,
' so every caller shares one copy. The structures after the module describe the byte layout of
' [0x1100] user info data received from the terminal.
Option Strict Off
Option Explicit On
Imports DAO
Module basPublic

    ''' <summary>
    ''' Flags for the Win32 FormatMessage call: take the text from the system table and ignore
    ''' insert sequences. The language value selects the default language.
    ''' </summary>
    Public Const FORMAT_MESSAGE_IGNORE_INSERTS As Integer = &H200
    Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
    Public Const PROCESS_DEFAULT_LANGUAGE As Integer = &H400

    ''' <summary>
    ''' Extend Function
    ''' </summary>
    Public Declare Function ReadFelica Lib "ReadFelica.dll" (ByVal inipath As String, ByVal csvpath As String) As Boolean

    ''' <summary>
    ''' Extend Function
    ''' </summary>
    Public Declare Sub GetLastErrs Lib "ReadFelica.dll" (ByRef piErrFels As Short, ByRef piFelicaSdkLib As Short, ByRef piRwSdkLib As Short)

    ''' <summary>
    ''' Extend Function
    ''' </summary>
    Public Declare Sub GetLastErrMsg Lib "ReadFelica.dll" (ByVal pszErrMsg As String, ByVal dwBufSize As Integer)

    ''' <summary>
    ''' Card read settings; SystemCode and ServiceCode each hold two bytes once Initialize runs.
    ''' </summary>
    Public Structure SSFCINFO
        ''' <summary>
        ''' VBFixedArray(1) gives bounds 0 to 1 but allocates nothing, so this field is Nothing
        ''' until Initialize runs.
        ''' </summary>
        <VBFixedArray(1)> Dim SystemCode() As Byte
        <VBFixedArray(1)> Dim ServiceCode() As Byte
        Dim ReadBlock As Short
        ''' <summary>
        ''' ShiftByte and ReadByte have no declared size, so Initialize leaves them Nothing; code
        ''' that uses them must ReDim them first.
        ''' </summary>
        Dim ShiftByte() As Short
        Dim ReadByte() As Short

        ''' <summary>
        ''' Call this before using SystemCode or ServiceCode, because a new SSFCINFO has both arrays
        ''' set to Nothing.
        ''' </summary>
        Sub Initialize()
            ReDim SystemCode(1)
            ReDim ServiceCode(1)
        End Sub
    End Structure

    ''' <summary>
    ''' A single DAO engine created when the module is first used, so all database access shares one
    ''' engine.
    ''' </summary>
    Friend DAODBEngine_definst As New DAO.DBEngine

    ''' <summary>
    ''' 暗号化情報
    ''' </summary>
    Public strIDMUID As String = ""
    ''' <summary>
    ''' strID and strUSERID start as empty strings rather than Nothing, so string comparisons work
    ''' before anything is assigned.
    ''' </summary>
    Public strID As String = ""
    Public strUSERID As String = ""

    ''' <summary>
    ''' Mirrors the Win32 STARTUPINFO layout with 32-bit fields, so pointer and handle members fit
    ''' in a 32-bit process only.
    ''' </summary>
    Structure STARTUPINFO
        Dim cb As Integer
        Dim lpReserved As Integer
        Dim lpDesktop As Integer
        Dim lpTitle As Integer
        Dim dwX As Integer
        Dim dwY As Integer
        Dim dwXSize As Integer
        Dim dwYSize As Integer
        Dim dwXCountChars As Integer
        Dim dwYCountChars As Integer
        Dim dwFillAttribute As Integer
        Dim dwFlags As Integer
        ''' <summary>
        ''' Two 16-bit members sit here so that the fields after them line up with the Win32 layout.
        ''' </summary>
        Dim wShowWindow As Short
        Dim cbReserved2 As Short
        Dim lpReserved2 As Integer
        Dim hStdInput As Integer
        Dim hStdOutput As Integer
        Dim hStdError As Integer
    End Structure

    ''' <summary>
    ''' Used for CreateProcess-style calls; nLength should hold the structure size in bytes, which
    ''' is 12 here.
    ''' </summary>
    Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Integer
    End Structure

    ''' <summary>
    ''' Filled in by the process-creation call with the new process and thread handles and their
    ''' IDs.
    ''' </summary>
    Structure PROCESS_INFORMATION
        Dim hProcess As Integer
        Dim hThread As Integer
        Dim dwProcessId As Integer
        Dim dwThreadId As Integer
    End Structure

    Public Const SW_HIDE As Short = 0
    Public Const STATUS_WAIT_0 As Integer = &H0
    ''' <summary>
    ''' STATUS_TIMEOUT has no declared type, so under Option Strict Off it becomes Integer and
    ''' equals WAIT_TIMEOUT.
    ''' </summary>
    Public Const STATUS_TIMEOUT = &H102
    Public Const WAIT_TIMEOUT As Integer = &H102
    Public Const WAIT_FAILED As Integer = -1
    ''' <summary>
    ''' The hex literal &amp;HFFFFFFFF fits an Integer as -1, so INFINITE has the same value as
    ''' WAIT_FAILED and the two cannot be told apart by value.
    ''' </summary>
    Public Const INFINITE As Integer = &HFFFFFFFF
    Public Const STATUS_PENDING As Integer = &H103
    ''' <summary>
    ''' GetExitCodeProcess reports this value while the process is still running.
    ''' </summary>
    Public Const STILL_ACTIVE As Integer = STATUS_PENDING

    ''' <summary>
    ''' One log display pattern: a start time, an end time and a colour, all kept as strings.
    ''' </summary>
    Public Structure LOGDISP
        Dim STime As String
        Dim ETime As String
        Dim Color As String
    End Structure

    ''' <summary>
    ''' System information
    ''' </summary>
    Public Structure SYSINFO
        'SecureStorage.ini
        Dim AppPath As String
        Dim exePath As String    ' 起動パス
        Dim DefaultLogDir As String    ' デフォルトログ出力先ディレクトリ
        Dim ScrMode As Short    ' デフォルト画面表示モード
        Dim DefaultHistMode As Short    ' デフォルト履歴取得モード
        Dim MaxRetryCnt As Short    ' 最大再試行回数
        Dim DataType As Short    ' データ区分
        Dim SSFCFlg As Short    ' 暗号化
        Dim LogPtnCnt As Short    ' ログパターン数
        ''' <summary>
        ''' No size is declared, so the array is Nothing until something ReDims it.
        ''' </summary>
        Dim LogPtn() As LOGDISP    ' ログパターン
        Dim DefaultStorage As Short    ' 保管場所の初期値
        Dim EventLogLevel As Short    ' イベントログのログ出力レベル
        Dim ConvertFlg As Short

    End Structure

    ''' <summary>
    ''' System information
    ''' </summary>
    Public tSysInfo As SYSINFO

    ''' <summary>
    ''' Shared card read settings; Initialize must be called before its byte arrays are used.
    ''' </summary>
    Public tSSFCInfo As SSFCINFO

    Public Const SYSINI As String = "SecureStorage.ini"
    Public Const ELOCKERINI As String = "E_Locker.ini"
    Public Const ELOCKERCONFIG As String = "E_Locker.exe.config"
    Public Const FELICAINI As String = "FelsLib.ini"
    Public Const MDBPASS As String = "YOUR_MDB_PASSWORD"
    Public Const PARAM_FILE As String = "E_Locker_Param.txt"
    Public Const CLOCK_PAMAM As String = "時刻設定.txt"
    ''' <summary>
    ''' Command codes are kept as hexadecimal text, not as numbers.
    ''' </summary>
    Public Const CMD_HIST_GET As String = "0x1000"
    Public Const CMD_USER_GET As String = "0x1100"
    Public Const CMD_USER_SET As String = "0x3200"
    Public Const CMD_CLOCK_SET As String = "0x2000"

    ''' <summary>
    ''' Holds "", the separators "/" and ":", and the card ID type labels.
    ''' </summary>
    Public Const C_BLANK As String = ""
    Public Const C_SPLIT As String = "/"
    Public Const C_COLON As String = ":"
    Public Const C_IDM As String = "IDm"
    Public Const C_UID As String = "UID"
    Public Const C_PUPI As String = "PUPI"
    Public Const C_ID As String = "ID"
    ''' <summary>
    ''' Column indexes for the history grid, numbered 0 to 7 in order.
    ''' </summary>
    Public Const C_DGV_HI_COL_DOORNO As Integer = 0         ' 倉庫 
    Public Const C_DGV_HI_COL_NOTES As Integer = 1          ' 名前
    Public Const C_DGV_HI_COL_HISTTIME As Integer = 2       ' 取得時刻 
    Public Const C_DGV_HI_COL_IDM As Integer = 3            ' IDm
    Public Const C_DGV_HI_COL_EMPNM As Integer = 4
    Public Const C_DGV_HI_COL_STATUS As Integer = 5
    Public Const C_DGV_HI_COL_CARDCATEGORY As Integer = 6
    Public Const C_DGV_HI_COL_HISTGETTIME As Integer = 7

    ''' <summary>
    ''' Column indexes for the user grid, starting at 1. Index 4 is not named, and C_DGV_UI_COL_IDM
    ''' has no type, so it becomes Integer.
    ''' </summary>
    Public Const C_DGV_UI_COL_IDM = 1
    Public Const C_DGV_UI_COL_EMPNM As Integer = 2
    Public Const C_DGV_UI_COL_DOORNO As Integer = 3
    Public Const C_DGV_UI_COL_ID As Integer = 5
    Public Const C_DGV_UI_COL_EMPKN As Integer = 6
    Public Const C_DGV_UI_COL_VALIDFLG As Integer = 7
    Public Const C_DGV_UI_COL_VALIDTERM As Integer = 8
    Public Const C_DGV_UI_COL_CERTFLG As Integer = 9
    Public Const C_DGV_UI_COL_NOTES As Integer = 10
    Public Const C_DGV_UI_COL_USERSID As Integer = 11
    Public Const C_DGV_UI_COL_MODE As Integer = 12
    Public Const C_DGV_UI_COL_ENCRYPTID As Integer = 13
    Public Const C_DGV_UI_COL_DOORNO_HID As Integer = 14

    ''' <summary>
    ''' Column indexes for the door grid; indexes 0 and 5 are not named.
    ''' </summary>
    Public Const C_DGV_DI_COL_DOORNO As Integer = 1         ' 倉庫 
    Public Const C_DGV_DI_COL_NOTES As Integer = 2          ' 軸
    Public Const C_DGV_DI_COL_DOORTYPE As Integer = 3       ' 扉 
    Public Const C_DGV_DI_COL_IDM As Integer = 4            ' IDm
    Public Const C_DGV_DI_COL_CAMPANYCODE As Integer = 6    ' 会社コード
    Public Const C_DGV_DI_COL_BOARDNO As Integer = 7       ' 代理店コード
    Public Const C_DGV_DI_COL_SERIALNO As Integer = 8      ' 機種コード
    Public Const C_DGV_DI_COL_LOTNO As Integer = 9         ' 種別コード
    Public Const C_DGV_DI_COL_HISTGETTIME As Integer = 10   ' 取得時刻
    Public Const C_DGV_DI_COL_MODE As Integer = 11         ' 操作
    Public Const C_DGV_DI_COL_USERSID As Integer = 12

    ''' <summary>
    ''' Column indexes for the time sync grid, numbered 0 to 4.
    ''' </summary>
    Public Const C_DGV_TS_COL_DOORNO As Integer = 0         ' 倉庫 
    Public Const C_DGV_TS_COL_NOTES As Integer = 1          ' 軸
    Public Const C_DGV_TS_COL_BOARDNO As Integer = 2       ' 基板番号
    Public Const C_DGV_TS_COL_OLDSYNCTIME As Integer = 3   ' 前回同期時刻
    Public Const C_DGV_TS_COL_NEWSYNCTIME As Integer = 4    ' 未送信の履歴件数

    ''' <summary>
    ''' Column indexes for the settings user grid, numbered 1 to 6.
    ''' </summary>
    Public Const C_DGV_SET_COL_USERID As Integer = 1          ' 名前
    Public Const C_DGV_SET_COL_PASSWD As Integer = 2
    Public Const C_DGV_SET_COL_PASSWDFORCHK As Integer = 3
    Public Const C_DGV_SET_COL_USERNM As Integer = 4
    Public Const C_DGV_SET_COL_AUTH As Integer = 5
    Public Const C_DGV_SET_COL_MODE As Integer = 6

    ''' <summary>
    ''' Index 3 is skipped, so the value column sits at 4.
    ''' </summary>
    Public Const C_DGV_C_SET_COL_STIME As Integer = 0
    Public Const C_DGV_C_SET_COL_ETIME As Integer = 1
    Public Const C_DGV_C_SET_COL_DISPCOLOR As Integer = 2
    Public Const C_DGV_C_SET_COL_VALUE As Integer = 4

    ''' <summary>
    ''' Auth level and search/update flags are shared by every caller; their values are kept only by
    ''' code outside this module.
    ''' </summary>
    Public iAuth As Short
    Public isSearch_UI As Boolean
    Public isSearch_DI As Boolean
    Public isUpdate_UI As Boolean
    Public isUpdate_DI As Boolean

    ''' <summary>
    ''' The attribute sets bounds 0 to 1 but allocates nothing, so the array stays Nothing until it
    ''' is ReDimmed.
    ''' </summary>
    <VBFixedArray(1)> Public serviceCode_For_ReadFelica() As Byte

End Module

    ''' <summary>
    ''' 端末から受信する[0x1100]User Infoデータ
    ''' </summary>
    ''' <remarks>受信データ変換用</remarks>
    Public Structure DEVICE_DATA_NFC_14443A_18092_106K
        ''' <summary>
        ''' With no StructLayout attribute, the structure is laid out sequentially, so fields follow
        ''' this order with natural alignment padding.
        ''' </summary>
        Dim target_number As UInteger
        Dim sens_res As UShort
        Dim sel_res As Byte
        Dim NFCID1_size As Byte
        ''' <summary>
        ''' SizeConst makes the marshaller copy exactly 10 bytes inline, whatever NFCID1_size holds.
        ''' </summary>
        <Runtime.InteropServices.MarshalAs( _
            System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=10)> _
        Dim NFCID1() As Byte
        ''' <summary>
        ''' ATS_size counts bytes, but the ATS array maps only one byte, so later bytes fall outside
        ''' this layout.
        ''' </summary>
        Dim ATS_size As Byte
        <Runtime.InteropServices.MarshalAs( _
         System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=1)> _
        Dim ATS() As Byte
    End Structure

    ''' <summary>
    ''' 端末から受信する[0x1100]User Infoデータ
    ''' </summary>
    ''' <remarks>受信データ変換用</remarks>
    Public Structure DEVICE_DATA_NFC_14443B_106K
        ''' <summary>
        ''' The 12-byte ATQB array is copied inline right after the 4-byte target_number.
        ''' </summary>
        Dim target_number As UInteger
        <Runtime.InteropServices.MarshalAs( _
        System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=12)> _
        Dim ATQB() As Byte
        Dim ATTRIB_size As Byte
        <Runtime.InteropServices.MarshalAs( _
         System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=1)> _
        Dim ATTRIB() As Byte

    End Structure

    ''' <summary>
    ''' 端末から受信する[0x1100]User Infoデータ
    ''' </summary>
    ''' <remarks>受信データ変換用</remarks>
    Public Structure DEVICE_DATA_NFC_18092_212_424K
        ''' <summary>
        ''' Because sequential layout aligns target_number to 4 bytes, three padding bytes follow
        ''' this 1-byte id.
        ''' </summary>
        Dim id As Byte
        Dim target_number As UInteger
        <Runtime.InteropServices.MarshalAs( _
            System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=8)> _
        Dim NFCID2() As Byte
        <Runtime.InteropServices.MarshalAs( _
            System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=8)> _
        Dim Pad() As Byte
        ''' <summary>
        ''' RD maps only its first byte, whatever RD_size says.
        ''' </summary>
        Dim RD_size As Byte
        <Runtime.InteropServices.MarshalAs( _
         System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=1)> _
        Dim RD() As Byte
    End Structure

    ''' <summary>
    ''' 端末から受信する[0x1100]User Infoデータ
    ''' </summary>
    ''' <remarks>受信データ変換用</remarks>
    Public Structure DEVICE_INFO
        ''' <summary>
        ''' dev_info maps one byte after target_device; any device-specific bytes beyond it are not
        ''' covered by this layout.
        ''' </summary>
        Dim target_device As UInteger
        <Runtime.InteropServices.MarshalAs( _
           System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=1)> _
        Dim dev_info() As Byte
    End Structure
