Option Strict On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Timers
Imports System
Imports System.ComponentModel

Namespace Felica_Nfc_Read
''' <summary>
''' Drives an NFC reader through felica_nfc_dll_wrapper. init registers two window messages and
''' opens the reader; a polling call then starts poll mode and blocks in a hidden ListenerWindow
''' dialog, after which NfcF_Read and NfcF_Write exchange raw frames with a FeliCa card. The window
''' handle and message names are handed to the library, and when a watched message reaches WndProc,
''' the handler event lets MessageHandler decode the card data and close the window, which ends the
''' dialog. The window is a Shared field, so the nested MessageHandler can close it, and a 10-second
''' timer closes it if no watched message comes first. Card data is cloned from MessageHandler into
''' NfcId, NfcPad and RD, and term stops polling and releases the reader.
''' </summary>
Public Class felica_nfc_support

    ''' <summary>
    ''' Carries a window message that matched a watched id from ListenerWindow.WndProc to
    ''' subscribers such as MessageHandler.messageHandlerFunc.
    ''' </summary>
    Public Class MessageReceivedEventArgs
        Inherits System.EventArgs

        Private ReadOnly _message As System.Windows.Forms.Message

        Public Sub New(ByVal message As System.Windows.Forms.Message)
            _message = message
        End Sub

        Public ReadOnly Property Message() As System.Windows.Forms.Message
            Get
                Return _message
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Signature of ListenerWindow.handler. WndProc raises it with sender set to Nothing, so
    ''' handlers must read everything from the event arguments.
    ''' </summary>
    Public Delegate Sub MessageReceivedEventHandler(ByVal sender As Object, ByVal e As MessageReceivedEventArgs)

	''' <summary>
	''' Hidden form that serves as a modal message loop. polling blocks in ShowDialog until this
	''' window is closed by MessageHandler, by the timeout timer, or by anything else that calls
	''' Close.
	''' </summary>
	Public Class ListenerWindow
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' 捕捉する最大数
        ''' </summary>
        ''' <remarks>
        ''' 初期値に使われる
        ''' </remarks>
        Private Const MAX_MESSAGES As Integer = 2

        ''' <summary>
        ''' 指定されたWindowsメッセージを受信したときのイベント
        ''' </summary>
        Public Event handler As MessageReceivedEventHandler

        ''' <summary>
        ''' 待ち受けるWindowsメッセージのウィンドウメッセージ
        ''' </summary>
        Private messageSet As UInteger()
        ''' <summary>
        ''' 現在登録されているウィンドウメッセージの数
        ''' </summary>
        Private registeredMessage As Integer

        ''' <summary>ListenerWindow クラスの新しいインスタンスを初期化します。</summary>
        Public Sub New()
            ' Sized from MAX_MESSAGES, so the array holds exactly the two ids that init registers.
            MyBase.New
            ' 配列を確保する
            messageSet = New UInteger(MAX_MESSAGES - 1) {}

            registeredMessage = 0
            ' フォームが作成された時点でVisible=trueとなっており、
            ' ウィンドウが一瞬表示されてしまうので、Visible=falseとする
            Me.Visible = False
        End Sub

        '-------------------------------------
        ' 設定
        '-------------------------------------

        ''' <summary>
        '''  待ち受けるWindowsメッセージを追加します。
        ''' </summary>
        ''' <param name="message">追加するウィンドウメッセージ</param>
        ''' <returns>成功したらTrue、失敗したらFalseを返します。</returns>
        Public Function WatchMessage(ByVal message As UInteger) As Boolean
            ' まだ十分な空きがあるかチェック
            If registeredMessage < messageSet.Length Then
                ' あれば追加
                messageSet(registeredMessage) = message
                ' registeredMessage is both the count and the next free slot. Duplicates are
                ' stored again. Once both slots are filled, every later call returns False.
                registeredMessage += 1

                Return True
            Else
                ' なければ失敗
                Return False
            End If
        End Function

        ''' <summary>
        ''' 見えないウィンドウとして作成するためのパラメータを返します。
        ''' </summary>
        Protected Overrides ReadOnly Property CreateParams() As _
            System.Windows.Forms.CreateParams
            Get
                ' Starts from the base parameters so the class name and other defaults stay in
                ' place. Only the styles and the size are replaced, giving a zero-sized window.
                Dim cp As CreateParams = MyBase.CreateParams
                ' 見えないウィンドウとして作成する
                cp.ExStyle = &H80
                cp.Style = &H90090000
                cp.Width = 0
                cp.Height = 0
                Return cp
            End Get
        End Property

        ''' <summary>
        ''' 実際のウィンドウメッセージ捕捉処理部分
        ''' </summary>
        ''' <param name="m"></param>
        Protected Overrides Sub WndProc(ByRef m As Message)
            ' Every registered slot is compared, so a match is found wherever the id sits in the
            ' list. A non-matching message skips the event and only reaches the base handler.
            Dim isWatchedMessage As Boolean = False
            ' NOTE: メッセージは登録した順番に調べる...ということにする
            For idx As Integer = 0 To registeredMessage - 1
                If messageSet(idx) = m.Msg Then
                    isWatchedMessage = True
                End If
            Next idx
            ' handlerEvent is the backing field that Visual Basic generates for the handler event,
            ' and it is Nothing until init calls AddHandler. The timer is stopped before the event
            ' is raised. After the first watched message, the window therefore stays open until a
            ' handler closes it rather than timing out.
            If isWatchedMessage AndAlso handlerEvent IsNot Nothing Then
                lwTimer.Enabled = False
                RaiseEvent handler(Nothing, New MessageReceivedEventArgs(m))
            End If

            ' Runs for every message, watched or not, so normal form processing such as closing
            ' and painting still happens.
            MyBase.WndProc(m)
        End Sub

        ''' <summary>
        ''' Created afresh on each Shown, which fires once for each ShowDialog in polling. It bounds
        ''' the wait for a card.
        ''' </summary>
        Private lwTimer As System.Timers.Timer

        Private Sub ListenerWindow_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

            lwTimer = New Timers.Timer
            AddHandler lwTimer.Elapsed, AddressOf OnTimedEvent
            ' 10000 ms, so a dialog that sees no watched message closes after 10 seconds. polling
            ' then returns using whatever state MessageHandler holds.
            lwTimer.Interval = 10000
            lwTimer.Enabled = True
        End Sub

        ''' <summary>
        ''' Elapsed fires on a thread-pool thread, so Close is marshalled to the window's thread
        ''' through Invoke rather than called directly.
        ''' </summary>
        Private Sub OnTimedEvent(ByVal source As Object, ByVal e As ElapsedEventArgs)
            lwTimer.Enabled = False
            Me.Invoke(New CloseDelegate(AddressOf Me.Close))
        End Sub

        ''' <summary>
        ''' Stops the timer on every close path, so a pending Elapsed cannot try to close a window
        ''' that is already closing.
        ''' </summary>
        Private Sub ListenerWindow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            If lwTimer IsNot Nothing Then
                lwTimer.Enabled = False
            End If
        End Sub

        Public Delegate Sub CloseDelegate()
    End Class

#Region "DLL import"
    ''' <summary>
    ''' Win32 call that maps a string to a message id. The same string gives the same id, and it
    ''' returns 0 on failure, which is what init checks.
    ''' </summary>
    <DllImport("User32.dll")> _
Private Shared Function RegisterWindowMessage( _
ByVal lpString As String) As UInteger
    End Function
#End Region

    Private mFeliCaNfcDllWrapperClass As felica_nfc_dll_wrapper


    ''' <summary>
    ''' Exposes the reader wrapper so callers can issue library calls this class does not wrap.
    ''' </summary>
    Public ReadOnly Property felica_nfc() As felica_nfc_dll_wrapper
        Get
            Return mFeliCaNfcDllWrapperClass
        End Get
    End Property

    ''' <summary>
    ''' These exact strings are registered in init and also handed to
    ''' FeliCaLibNfcSetPollCallbackParameters in both polling methods. Changing one use without the
    ''' other would make the watched ids differ from the names the library is given.
    ''' </summary>
    Private msg_str_of_find As String = "find"
    Private msg_str_of_enable As String = "enable"

    ''' <summary>
    ''' Shared, so every new felica_nfc_support replaces the window used by all instances, including
    ''' the one MessageHandler closes.
    ''' </summary>
    Private Shared mListenerWindow As ListenerWindow = Nothing
    Private mMessageHandler As MessageHandler = Nothing

    ''' <summary>
    ''' Only builds the objects. init has to run before any polling or card access.
    ''' </summary>
    Public Sub New()
        mListenerWindow = New ListenerWindow
        mFeliCaNfcDllWrapperClass = New felica_nfc_dll_wrapper()
    End Sub

    ''' <summary>
    ''' The order matters: message ids first, then MessageHandler and the watch list, then the event
    ''' hookup, and only then the library. If Open fails, ErrorRoutine closes and uninitializes
    ''' again. A second init on the same window returns False at the first WatchMessage, because
    ''' both slots are already taken.
    ''' </summary>
    Public Function init() As Boolean
        Dim ret As Boolean
        Dim card_find_message As UInteger
        Dim card_enable_message As UInteger

        card_find_message = RegisterWindowMessage(msg_str_of_find)
        If card_find_message = 0 Then
            Console.Write("Failed: RegisterWindowMessage" & ControlChars.Lf)
            Return False
        End If
        card_enable_message = RegisterWindowMessage(msg_str_of_enable)
        If card_enable_message = 0 Then
            Console.Write("Failed: RegisterWindowMessage" & ControlChars.Lf)
            Return False
        End If

        ' The handler gets the same two ids the window watches, so it can tell a find message from
        ' an enable message.
        mMessageHandler = New MessageHandler(card_find_message, card_enable_message)
        If mListenerWindow.WatchMessage(card_find_message) = False Then
            Console.Write("Failed: WatchMessage" & ControlChars.Lf)
            Return False
        End If
        If mListenerWindow.WatchMessage(card_enable_message) = False Then
            Console.Write("Failed: WatchMessage" & ControlChars.Lf)
            Return False
        End If
        ' Connects WndProc to the handler. Without this line, handlerEvent stays Nothing and
        ' watched messages only reach the timeout path.
        AddHandler mListenerWindow.handler, AddressOf mMessageHandler.messageHandlerFunc

        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcInitialize()
        If ret = False Then
            Console.Write("Failed: FeliCaLibNfcInitialize" & ControlChars.Lf)
            Return False
        End If

        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcOpen("usb0")
        If ret = False Then
            Console.Write("Failed: FeliCaLibNfcOpen" & ControlChars.Lf)
            Call ErrorRoutine()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Holds 8 bytes after a FeliCa poll, or NFCID1_size bytes after an NFC-A poll. It keeps its
    ''' old value when a later poll fails early. NfcF_Read and NfcF_Write copy 8 bytes from it, so
    ''' they need a successful FeliCa poll first.
    ''' </summary>
    Private mNfcId() As Byte = Nothing
    Public ReadOnly Property NfcId() As Byte()
        Get
            Return mNfcId
        End Get
    End Property

    Private mNfcPad() As Byte = Nothing
    Public ReadOnly Property NfcPad() As Byte()
        Get
            Return mNfcPad
        End Get
    End Property

    ''' <summary>
    ''' Reset to Nothing by unpoll before each poll. A FeliCa card fills two bytes and an NFC-A card
    ''' fills one sel_res byte.
    ''' </summary>
    Private mRD() As Byte = Nothing

    Public ReadOnly Property RD() As Byte()
        Get
            Return mRD
        End Get
    End Property

    ''' <summary>
    ''' Blocks the caller until the listener window closes. It succeeds only when MessageHandler
    ''' reported success, set an id, and found a device type that overlaps target_device. For a
    ''' FeliCa target it then sends one pass-through request whose reply is discarded, with only the
    ''' call result checked.
    ''' </summary>
    Public Function polling(ByVal target_device As UInteger) As Boolean
        Dim ret As Boolean
        Dim sys_req_bytearr() As Byte
        Dim sys_req_len As UInt16
        Dim sys_resp_bytearr() As Byte
        Dim sys_resp_len As UInt16
        Dim SysReq() As Byte
        Dim i As UInt16
        Dim tmp_buf() As Byte

        ' Clears RD and stops any earlier device access and poll mode, so results from the last
        ' card are not reused.
        Call unpoll()

        ' Reading Handle creates the window handle if it does not exist yet, so the library gets a
        ' valid target before ShowDialog runs.
        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcSetPollCallbackParameters(mListenerWindow.Handle, msg_str_of_find, msg_str_of_enable)
        If ret = False Then
            Console.Write("Failed: FeliCaLibNfcSetPollCallbackParameters" & ControlChars.Lf)
            Return False
        End If

        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcStartPollMode(target_device)
        If ret = False Then
            Console.Write("Failed: FeliCaLibNfcStartPollMode" & ControlChars.Lf)
            Return False
        End If

        mListenerWindow.Visible = False

        ' ListenerWindowを閉じるまでここにとどまる
        mListenerWindow.ShowDialog()

        ' bRet becomes True only after the enable message. Any find message, or a failed
        ' StartDevAccess, resets it to False.
        If mMessageHandler.bRet = False Then
            Return False
        End If
        If mMessageHandler.NfcId Is Nothing Then
            Return False
        End If
        ' An exact comparison: pollingFandM passes 7, which is not equal to 6, so the pad check,
        ' the pad copy and the pass-through request are all skipped for it.
        If target_device = DEVICE_TYPE_FELICA Then
            If mMessageHandler.NfcPad Is Nothing Then
                Return False
            End If
        End If
        ' Bitmask test. For example, a FeliCa target of 6 with a card reporting 2 gives 2 And 6 =
        ' 2, which is accepted. A MIFARE target of 1 with the same card gives 0, and the call
        ' returns False.
        If (mMessageHandler.TargetDevice And target_device) = 0 Then
            Return False
        End If
        ' Cloned so the next handler run, which replaces its own arrays, cannot change what
        ' callers read here.
        mRD = CType(mMessageHandler.RD.Clone, Byte())
        mNfcId = CType(mMessageHandler.NfcId.Clone, Byte())
        If target_device = DEVICE_TYPE_FELICA Then
            mNfcPad = CType(mMessageHandler.NfcPad.Clone, Byte())
        End If

        ' Builds a six-byte request whose first byte equals its length. Bytes 2 and 3 are
        ' &HFF,&HFF when SSFCFlg is 0, and otherwise the two configured SystemCode bytes.
        If target_device = DEVICE_TYPE_FELICA Then
            If basPublic.tSysInfo.SSFCFlg = 0 Then
                tmp_buf = {6, 0, &HFF, &HFF, 0, 0}
                sys_req_bytearr = tmp_buf
            Else
                tmp_buf = {6, 0, basPublic.tSSFCInfo.SystemCode(0), basPublic.tSSFCInfo.SystemCode(1), 0, 0}
                sys_req_bytearr = tmp_buf
            End If

            sys_req_len = CType(sys_req_bytearr.Length, UInt16)
            ' 512-byte reply buffer. sys_resp_len starts at 0, and the reply is not examined
            ' afterwards.
            ReDim sys_resp_bytearr(BUFSIZ - 1)
            sys_resp_len = 0
            ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcThru(sys_req_bytearr, sys_req_len, _
                sys_resp_bytearr, sys_resp_len)
            If ret = False Then
                Console.WriteLine("Failed: FeliCaLibNfcThru")
                ErrorRoutine()
                ' Sets a process-wide exit code of 1 on top of the False result. ErrorRoutine has
                ' already closed the reader by this point.
                Environment.ExitCode = 1
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same sequence as polling, but failures go to basCommon.subOutputLog with status 1. The
    ''' request in the FeliCa step always uses &amp;HFF,&amp;HFF (255,255), whatever SSFCFlg holds.
    ''' </summary>
    Public Function polling_For_ReadFelica(ByVal target_device As UInteger) As Boolean

        Dim ret As Boolean
        Dim sys_req_bytearr() As Byte
        Dim sys_req_len As UInt16
        Dim sys_resp_bytearr() As Byte
        Dim sys_resp_len As UInt16

        Call unpoll()

        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcSetPollCallbackParameters(mListenerWindow.Handle, msg_str_of_find, msg_str_of_enable)
        If ret = False Then
            Dim cErrMsg As String = "Failed: FeliCaLibNfcSetPollCallbackParameters" & ControlChars.Lf
            Dim tStatus As Short = 1
            Call basCommon.subOutputLog(cErrMsg, tStatus)
            Return False
        End If

        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcStartPollMode(target_device)
        If ret = False Then
            Dim cErrMsg As String = "Failed: FeliCaLibNfcStartPollMode" & ControlChars.Lf
            Dim tStatus As Short = 1
            Call basCommon.subOutputLog(cErrMsg, tStatus)
            Return False
        End If

        mListenerWindow.Visible = False

        ' ListenerWindowを閉じるまでここにとどまる
        mListenerWindow.ShowDialog()

        If mMessageHandler.bRet = False Then
            Return False
        End If
        If mMessageHandler.NfcId Is Nothing Then
            Return False
        End If
        If target_device = DEVICE_TYPE_FELICA Then
            If mMessageHandler.NfcPad Is Nothing Then
                Return False
            End If
        End If
        If (mMessageHandler.TargetDevice And target_device) = 0 Then
            Return False
        End If
        mRD = CType(mMessageHandler.RD.Clone, Byte())
        Me.mNfcId = CType(mMessageHandler.NfcId.Clone, Byte())
        If target_device = DEVICE_TYPE_FELICA Then
            Me.mNfcPad = CType(mMessageHandler.NfcPad.Clone, Byte())
        End If
        If target_device = DEVICE_TYPE_FELICA Then

            sys_req_bytearr = {6, 0, 255, 255, 0, 0}

            sys_req_len = CType(sys_req_bytearr.Length, UInt16)
            ReDim sys_resp_bytearr(BUFSIZ - 1)
            sys_resp_len = 0

            ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcThru(sys_req_bytearr, sys_req_len, _
                sys_resp_bytearr, _
                sys_resp_len)

            If ret = False Then
                Dim cErrMsg As String = "Failed: FeliCaLibNfcThru" & ControlChars.Lf
                Dim tStatus As Short = 1
                Call basCommon.subOutputLog(cErrMsg, tStatus)
                Call ErrorRoutine()
                Environment.ExitCode = 1
                Return False
            End If

        End If

        Return True
    End Function

    ''' <summary>
    ''' FeliCa target 6 (212K Or 424K), so the pad and the pass-through step apply.
    ''' </summary>
    Public Function pollingF() As Boolean
        Return polling(DEVICE_TYPE_FELICA)
    End Function

    Public Function polling_For_ReadFelica() As Boolean
        Return polling_For_ReadFelica(DEVICE_TYPE_FELICA)
    End Function

    ''' <summary>
    ''' NFC-A target 1. The id is NFCID1_size bytes long, RD has one byte, and no pass-through
    ''' request is sent.
    ''' </summary>
    Public Function pollingM() As Boolean
        Return polling(DEVICE_TYPE_MIFARE)
    End Function

    ''' <summary>
    ''' Target 7. It accepts NFC-A or FeliCa cards but skips the FeliCa-only steps in polling,
    ''' because those steps test for equality with 6.
    ''' </summary>
    Public Function pollingFandM() As Boolean
        Return polling(DEVICE_TYPE_FELICA Or DEVICE_TYPE_MIFARE)
    End Function

    ''' <summary>
    ''' Only RD is cleared here. NfcId and NfcPad keep their previous values. Either failure runs
    ''' ErrorRoutine, which closes and uninitializes the reader, and the caller continues anyway
    ''' because nothing is returned.
    ''' </summary>
    Private Sub unpoll()

        Dim ret As Boolean

        ' 前回のデータはクリアする 
        mRD = Nothing
        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcStopDevAccess(0)
        If ret = False Then
            Console.Write("Failed: FeliCaLibNfcStopDevAccess" & ControlChars.Lf)
            Call ErrorRoutine()
            Exit Sub
        End If

        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcStopPollMode()
        If ret = False Then
            Console.Write("Failed: FeliCaLibNfcStopPollMode" & ControlChars.Lf)
            Call ErrorRoutine()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Stops polling, then closes and uninitializes. It stops at the first failed step, after
    ''' ErrorRoutine has already closed and uninitialized.
    ''' </summary>
    Public Sub term()
        Dim ret As Boolean

        Call unpoll()

        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcClose()
        If ret = False Then
            Console.Write("Failed: FeliCaLibNfcClose" & ControlChars.Lf)
            Call ErrorRoutine()
            Exit Sub
        End If

        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcUninitialize()
        If ret = False Then
            Console.Write("Failed: FeliCaLibNfcUninitialize" & ControlChars.Lf)
            Call ErrorRoutine()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Fetches two error words and prints each one as 8 hex digits, for example 0x0000001A. It then
    ''' calls Close and Uninitialize whatever the outcome, undoing the setup that init did.
    ''' </summary>
    Private Sub ErrorRoutine()

        Dim error_info(1) As UInteger
        Dim ret As Boolean

        error_info(0) = 0
        error_info(1) = 0
        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcGetLastError(error_info)
        Console.Write("error_info[0]: 0x{0:X8}" & ControlChars.Lf & "error_info[1]: 0x{1:X8}" & ControlChars.Lf, _
            error_info(0), error_info(1))

        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcClose()
        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcUninitialize()
    End Sub

    ''' <summary>
    ''' Bit flags that can be combined with Or for StartPollMode. MessageHandler compares the
    ''' reported type against single values.
    ''' </summary>
    Public Const DEVICE_TYPE_NFCA As UInteger = 1
    Public Const DEVICE_TYPE_NFCB As UInteger = 8              ' not implemented
    Public Const DEVICE_TYPE_NFCF_212K As UInteger = 2
    Public Const DEVICE_TYPE_NFCF_424K As UInteger = 4
    Public Const DEVICE_TYPE_MIFARE As UInteger = DEVICE_TYPE_NFCA
    Public Const DEVICE_TYPE_FELICA_212K As UInteger = DEVICE_TYPE_NFCF_212K
    Public Const DEVICE_TYPE_FELICA_424K As UInteger = DEVICE_TYPE_NFCF_424K
    ''' <summary>
    ''' 2 Or 4 = 6, meaning both FeliCa speeds.
    ''' </summary>
    Public Const DEVICE_TYPE_FELICA As UInteger = (DEVICE_TYPE_FELICA_212K Or DEVICE_TYPE_FELICA_424K)

    Public Const NFCID1_SIZE As Integer = 10
    Public Const NFCID2_SIZE As Integer = 8
    ''' <summary>
    ''' Equals the larger of the two id sizes, 10 bytes.
    ''' </summary>
    Public Const NFCID_SIZE_MAX As Integer = NFCID1_SIZE

    Private Const EXIT_FAILED As Integer = 1
    Private Const EXIT_SUCCEED As Integer = 0

    ''' <summary>
    ''' Size of the reply buffer for the pass-through request in polling.
    ''' </summary>
    Private Const BUFSIZ As Integer = 512

    ''' <summary>
    ''' Builds a request of 14 + 2*blocks bytes, for example 18 bytes for blocks = 2: length,
    ''' command, 8-byte id at offset 2, service count 1 at 10, service code at 11–12, block count at
    ''' 13, then 2-byte block list elements. The reply is accepted only if byte 10 is 0. Byte 12
    ''' gives the block count n, and n*16 bytes are copied from offset 13 into buf, which is resized
    ''' here.
    ''' </summary>
    Public Function NfcF_Read(ByRef buf() As Byte, ByVal block() As UInt16, ByVal blocks As Byte) As Boolean
        Dim send_buf() As Byte
        Dim send_buf_size As UInt16
        Dim recv_buf() As Byte
        Dim recv_buf_size As UInt16
        Dim recv_len As UInt16
        Dim blkList As UInt16
        Dim recvp As Integer

        ' NfcF -> ReadWithoutEncryption(0x06) -> 16byte/block
        Dim service_code() As Byte = basPublic.tSSFCInfo.ServiceCode

        ' Upper bound 14 + 2*blocks - 1, so the length is 14 + 2*blocks. With blocks = 0 the
        ' length is 14 and the loop does not run.
        ReDim send_buf(14 + (blocks * 2 - 1))
        send_buf(0) = CType(send_buf.Length, Byte)
        send_buf(1) = &H6    ' ReadWithoutEncryption
        System.Buffer.BlockCopy(mNfcId, 0, send_buf, 2, 8)
        send_buf(10) = 1    ' Service Number
        ' The two bytes are sent in the order they are stored in ServiceCode. NfcF_Write instead
        ' puts the low byte first.
        send_buf(11) = service_code(0)  ' Service Code
        send_buf(12) = service_code(1)  '   〃
        send_buf(13) = CType(blocks, Byte)    ' Number of Blocks

        For i As Integer = 0 To blocks - 1
            blkList = CreateBlockList2(block(i))
            send_buf(14 + (i * 2)) = CType(blkList >> 8, Byte)   ' Block List Element
            send_buf(15 + (i * 2)) = CType(blkList And &HFFUS, Byte)   ' Block List Element
        Next
        ' Taken from byte 0, so the size always matches the length byte. This limits the request
        ' to 255 bytes, which is 120 blocks at most.
        send_buf_size = send_buf(0)
        ReDim recv_buf(256 - 1)
        recv_buf_size = 0

        Dim ret As Boolean
        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcThru(send_buf, send_buf_size, _
            recv_buf, recv_buf_size)
        If ret = False Then
            Console.Write("Failed: FeliCaLibNfcThru" & ControlChars.Lf)
            Call ErrorRoutine()
            Return False
        End If
        ' サービスステータス0チェック
        recvp = 10
        ' A non-zero byte at offset 10 returns False without touching buf.
        If recv_buf(recvp) <> &H0 Then
            Return False
        End If

        recvp += 2
        ' 要求ブロック数 = 返却された要素数
        ReDim buf(recv_buf(recvp) * 16 - 1)
        recvp += 1
        System.Buffer.BlockCopy(recv_buf, recvp, buf, 0, buf.Length)

        Return True
    End Function

    ''' <summary>
    ''' Same frame layout and reply parsing as NfcF_Read. It takes the service code from
    ''' basPublic.serviceCode_For_ReadFelica and logs a Thru failure through basCommon.subOutputLog
    ''' as well.
    ''' </summary>
    Public Function NfcF_Read_For_ReadFelica(ByRef buf() As Byte, ByVal block() As UInt16, ByVal blocks As Byte) As Boolean
        Dim send_buf() As Byte
        Dim send_buf_size As UInt16
        Dim recv_buf() As Byte
        Dim recv_buf_size As UInt16
        Dim recv_len As UInt16
        Dim blkList As UInt16
        Dim recvp As Integer

        ' NfcF -> ReadWithoutEncryption(0x06) -> 16byte/block
        Dim service_code() As Byte = basPublic.serviceCode_For_ReadFelica

        ReDim send_buf(14 + (blocks * 2 - 1))
        send_buf(0) = CType(send_buf.Length, Byte)
        send_buf(1) = &H6    ' ReadWithoutEncryption
        System.Buffer.BlockCopy(mNfcId, 0, send_buf, 2, 8)
        send_buf(10) = 1    ' Service Number
        send_buf(11) = service_code(0)  ' Service Code
        send_buf(12) = service_code(1)  '   〃
        send_buf(13) = CType(blocks, Byte)    ' Number of Blocks

        For i As Integer = 0 To blocks - 1
            blkList = CreateBlockList2(block(i))
            send_buf(14 + (i * 2)) = CType(blkList >> 8, Byte)   ' Block List Element
            send_buf(15 + (i * 2)) = CType(blkList And &HFFUS, Byte)   ' Block List Element
        Next
        send_buf_size = send_buf(0)
        ReDim recv_buf(256 - 1)
        recv_buf_size = 0

        Dim ret As Boolean
        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcThru(send_buf, send_buf_size, _
            recv_buf, recv_buf_size)
        If ret = False Then
            Dim cErrMsg As String = "Failed: FeliCaLibNfcThru" & ControlChars.Lf
            Dim tStatus As Short = 1
            Call basCommon.subOutputLog(cErrMsg, tStatus)
            Call ErrorRoutine()
            Return False
        End If
        ' サービスステータス0チェック
        recvp = 10
        If recv_buf(recvp) <> &H0 Then
            Return False
        End If

        recvp += 2
        ' 要求ブロック数 = 返却された要素数
        ReDim buf(recv_buf(recvp) * 16 - 1)
        recvp += 1
        System.Buffer.BlockCopy(recv_buf, recvp, buf, 0, buf.Length)


        Return True
    End Function

    ''' <summary>
    ''' Writes one 16-byte block in a fixed 32-byte request: the header as in NfcF_Read, one block
    ''' list element at 14–15, and the first 16 bytes of buf at 16–31. buf must hold at least 16
    ''' bytes. Success needs byte 10 of the reply to be 0.
    ''' </summary>
    Public Function NfcF_Write(ByVal buf() As Byte, ByVal block As UInt16) As Boolean
        Dim send_buf(31) As Byte
        Dim send_buf_size As UInt16
        Dim recv_buf() As Byte
        Dim recv_buf_size As UInt16
        Dim blkList As UInt16
        Dim recvp As Integer

        ' NfcF -> WriteWithoutEncryption(0x08) -> 16byte/block
        '' 6 + NfcIdSize + 1 + 2 + 1 + 2*Blocks + nbytes

        send_buf(0) = CType(send_buf.Length, Byte)    ' <- 6 + NfcIdSize + 1 + 2 + 1 + 2*Blocks + nbytes
        ' The length byte is 32, taken from the fixed array size rather than computed.
        send_buf(1) = &H8   ' WriteWithoutEncryption
        System.Buffer.BlockCopy(mNfcId, 0, send_buf, 2, 8)	' 2 = locate(NfcId)
        send_buf(10) = 1    ' Service Number
        ' 9 is split into the low byte first: byte 11 gets 9 and byte 12 gets 0.
        send_buf(11) = CType((9 >> 0) And &HFF, Byte)  ' Service Code
        send_buf(12) = CType((9 >> 8) And &HFF, Byte)  '   〃
        send_buf(13) = 1    ' Number of Blocks

        ' Runs once. The index form keeps the same offsets as the multi-block loop in NfcF_Read.
        For i As Integer = 0 To 0
            blkList = CreateBlockList2(block)
            send_buf(14 + (i * 2)) = CType(blkList >> 8, Byte)   ' Block List Element
            send_buf(15 + (i * 2)) = CType(blkList And &HFFUS, Byte)   ' Block List Element
        Next
        System.Buffer.BlockCopy(buf, 0, send_buf, 16, 16)
        send_buf_size = send_buf(0)
        ReDim recv_buf(256 - 1)
        recv_buf_size = 0

        Dim ret As Boolean
        ret = mFeliCaNfcDllWrapperClass.FeliCaLibNfcThru(send_buf, send_buf_size, _
            recv_buf, recv_buf_size)
        If ret = False Then
            Console.Write("Failed: FeliCaLibNfcThru" & ControlChars.Lf)
            Call ErrorRoutine()
            Return False
        End If
        recvp = 10
        If recv_buf(recvp) <> &H0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sets the top bit of the block number. For block 5 this gives &amp;H8005, which is sent as
    ''' &amp;H80 and then &amp;H05. Bits already set in the high byte of block stay set.
    ''' </summary>
    Private Function CreateBlockList2(ByVal block As UInt16) As UInt16
        Return CType(&H8000US Or block, UInt16)
    End Function

    ''' <summary>
    ''' Receives watched messages from ListenerWindow, decodes the card data behind a find message,
    ''' starts device access, and closes the window on an enable message or on failure. polling
    ''' reads bRet and the arrays only after ShowDialog returns.
    ''' </summary>
    Public Class MessageHandler

        ''' <summary>
        ''' Reset to False at the start of every call. It is True only after an enable message, or
        ''' briefly after a successful StartDevAccess that is followed by more messages.
        ''' </summary>
        Public bRet As Boolean

        ''' <summary>
        ''' Shared wrapper instance, separate from the outer class's mFeliCaNfcDllWrapperClass.
        ''' StartDevAccess and GetLastError here go through it.
        ''' </summary>
        Private Shared FeliCaNfcDllWrapperClass As felica_nfc_dll_wrapper = New felica_nfc_dll_wrapper()

        Private target_number As UInteger

        Private card_find_message As UInteger
        Private card_enable_message As UInteger

        Private mNfcId() As Byte = Nothing
        Private mNfcPad() As Byte = Nothing
        Private mTargetDevice As UInteger = 0
        Private mRD() As Byte = Nothing

        Public ReadOnly Property NfcPad() As Byte()
            Get
                Return mNfcPad
            End Get
        End Property

        Public ReadOnly Property NfcId() As Byte()
            Get
                Return mNfcId
            End Get
        End Property

        Public ReadOnly Property RD() As Byte()
            Get
                Return mRD
            End Get
        End Property

        Public ReadOnly Property TargetDevice() As UInteger
            Get
                Return mTargetDevice
            End Get
        End Property

        Public Sub New(ByVal findMsg As UInteger, ByVal enableMsg As UInteger)
            card_find_message = findMsg
            card_enable_message = enableMsg
        End Sub

        ''' <summary>
        ''' A find message reads a DEVICE_INFO structure from LParam and decodes the device data
        ''' that follows it. Device types other than 1, 2 or 4 leave bRet False without closing the
        ''' window. An enable message sets bRet and closes the window, which ends ShowDialog in
        ''' polling.
        ''' </summary>
        Public Sub messageHandlerFunc(ByVal sender As Object, _
            ByVal e As MessageReceivedEventArgs)

            Dim error_info() As UInteger
            Dim target_device As DEVICE_INFO
            Dim arg1, arg2 As IntPtr
            Dim DEV_DATA_NFC_14443A_18092_106K As DEVICE_DATA_NFC_14443A_18092_106K
            Dim DEV_DATA_NFC_18092_212_424K As DEVICE_DATA_NFC_18092_212_424K

            bRet = False
            If e.Message.Msg = card_find_message Then
                arg2 = e.Message.LParam
                ' Only the id and RD are reset here. mNfcPad keeps the value from an earlier
                ' FeliCa card until the next FeliCa find.
                mNfcId = Nothing
                mRD = Nothing

                target_device = DirectCast( _
                    Marshal.PtrToStructure(arg2, GetType(DEVICE_INFO)), _
                    DEVICE_INFO)
                mTargetDevice = target_device.target_device
                ' Pointer arithmetic has to be done in an integer as wide as a pointer. Converting
                ' a 64-bit address with CInt could overflow, so the 8-byte case uses CLng. For
                ' example, an LParam of &H1000 with an offset of 8 gives &H1008.
                If IntPtr.Size = 8 Then
                    arg1 = CType(CLng(arg2) + CLng(Marshal.OffsetOf(GetType(DEVICE_INFO), "dev_info")), IntPtr)
                Else
                    arg1 = CType(CInt(arg2) + CInt(Marshal.OffsetOf(GetType(DEVICE_INFO), "dev_info")), IntPtr)
                End If
                ' Matches single device values only. A combined mask such as 6, or NFC-B's 8,
                ' falls through with no data read.
                Select Case mTargetDevice
                    Case DEVICE_TYPE_NFCA
                        If True Then
                            DEV_DATA_NFC_14443A_18092_106K = DirectCast( _
                                Marshal.PtrToStructure(arg1, GetType(DEVICE_DATA_NFC_14443A_18092_106K)), _
                                DEVICE_DATA_NFC_14443A_18092_106K)

                            target_number = DEV_DATA_NFC_14443A_18092_106K.target_number
                            ' On success bRet is True but the window stays open. polling's result
                            ' then depends on the enable message that follows.
                            bRet = FeliCaNfcDllWrapperClass.FeliCaLibNfcStartDevAccess(target_number)
                            If bRet = False Then
                                Console.Write("Failed: FeliCaLibNfcStartDevAccess" & ControlChars.Lf)
                                error_info = New UInteger(1) {}
                                error_info(0) = 0
                                error_info(1) = 0
                                FeliCaNfcDllWrapperClass.FeliCaLibNfcGetLastError(error_info)
                                ' Closing through the Shared window ends ShowDialog, and polling
                                ' returns False because bRet is False. The error words are fetched
                                ' but not printed.
                                mListenerWindow.Close()
                                Return
                            End If

                            ' The id length comes from the card's NFCID1_size, so it varies by
                            ' card. RD holds only sel_res.
                            ReDim mNfcId(DEV_DATA_NFC_14443A_18092_106K.NFCID1_size - 1)
                            Buffer.BlockCopy(DEV_DATA_NFC_14443A_18092_106K.NFCID1, 0, mNfcId, 0, DEV_DATA_NFC_14443A_18092_106K.NFCID1_size)
                            ReDim mRD(0)
                            mRD(0) = DEV_DATA_NFC_14443A_18092_106K.sel_res

                        End If

                    Case DEVICE_TYPE_FELICA_212K, DEVICE_TYPE_FELICA_424K
                        If True Then
                            DEV_DATA_NFC_18092_212_424K = DirectCast( _
                                Marshal.PtrToStructure(arg1, GetType(DEVICE_DATA_NFC_18092_212_424K)), _
                                DEVICE_DATA_NFC_18092_212_424K)

                            target_number = DEV_DATA_NFC_18092_212_424K.target_number
                            bRet = FeliCaNfcDllWrapperClass.FeliCaLibNfcStartDevAccess(target_number)
                            If bRet = False Then
                                Console.Write("Failed: FeliCaLibNfcStartDevAccess" & ControlChars.Lf)
                                error_info = New UInteger(1) {}
                                error_info(0) = 0
                                error_info(1) = 0
                                FeliCaNfcDllWrapperClass.FeliCaLibNfcGetLastError(error_info)
                                mListenerWindow.Close()
                                Return
                            End If

                            ' FeliCa ids and pads are always 8 bytes each. RD is two bytes, filled
                            ' only as far as the structure's RD array reaches and otherwise left
                            ' as 0.
                            ReDim mNfcId(NFCID2_SIZE - 1)
                            Buffer.BlockCopy(DEV_DATA_NFC_18092_212_424K.NFCID2, 0, mNfcId, 0, NFCID2_SIZE)
                            ReDim mNfcPad(NFCID2_SIZE - 1)
                            Buffer.BlockCopy(DEV_DATA_NFC_18092_212_424K.Pad, 0, mNfcPad, 0, NFCID2_SIZE)
                            ReDim mRD(1)
                            If DEV_DATA_NFC_18092_212_424K.RD.Length > 0 Then
                                mRD(0) = DEV_DATA_NFC_18092_212_424K.RD(0)
                                If DEV_DATA_NFC_18092_212_424K.RD.Length > 1 Then
                                    mRD(1) = DEV_DATA_NFC_18092_212_424K.RD(1)
                                End If
                            End If

                        End If
                End Select
            ElseIf e.Message.Msg = card_enable_message Then
                ' A successful result needs no device access here. polling still rejects it unless
                ' an earlier find left an id in place.
                bRet = True
                mListenerWindow.Close()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Block numbers for NfcF_Read and NfcF_Write, which pass each one through CreateBlockList2.
    ''' BLOCK_SIZE matches the 16 bytes per block those methods assume.
    ''' </summary>
    Public Const BLOCK_REG As UShort = 14
    Public Const BLOCK_RC As UShort = &H80
    Public Const BLOCK_MAC As UShort = &H81
    Public Const BLOCK_ID As UShort = &H82
    Public Const BLOCK_D_ID As UShort = &H83
    Public Const BLOCK_SER_C As UShort = &H84
    Public Const BLOCK_SYS_C As UShort = &H85
    Public Const BLOCK_CKV As UShort = &H86
    Public Const BLOCK_CK As UShort = &H87
    Public Const BLOCK_MC As UShort = &H88
    Public Const BLOCK_SIZE As UShort = 16

End Class
End Namespace
