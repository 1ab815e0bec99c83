Imports System.Runtime.InteropServices
Imports System.IO
Imports System.IO.Ports
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.Threading
Imports System.Runtime.Remoting.Messaging

''' <summary>
''' Drives a request/response exchange with a device over a serial port, one command at a time.
''' SendAsync frames a command and writes it. Incoming bytes are parsed byte by byte by the CmdPhase
''' state machine. Three timers resend, NACK or give up. The finished reply is handed back through
''' SendCompletedEventHandler on the context that called SendAsync. User and Vendor payloads can
''' carry a sequence number prefix and DES encryption. Certificate commands have key material
''' TripleDES-transformed on the way out and back.
''' </summary>
Public Class SecPort
    Public ReadOnly VerVendorLog As New Version(3, 0, 36)
    Public ReadOnly VerVendorCtrlParam As New Version(3, 0, 33)
    Public ReadOnly VerVendorFelicaId As New Version(3, 0, 33)
    Public ReadOnly VerVendorUserId As New Version(3, 0, 33)
    Public ReadOnly VerVendorMifareId As New Version(3, 0, 36)
    Public ReadOnly VerUserMifareId As New Version(3, 0, 36)
    Public ReadOnly VerVendorLateralCommand As New Version(3, 2, 49)
    ''' <summary>
    ''' Framing bytes: STX opens a frame and ETX closes its payload; ACK and NACK are sent and
    ''' received as single bytes outside any frame.
    ''' </summary>
    Private Const STX As Byte = 2
    Private Const ETX As Byte = 3
    Private Const ACK As Byte = 6
    Private Const NACK As Byte = 21
    ''' <summary>
    ''' Cap on mRetrySend. One counter covers both whole-frame resends and NACK requests, so a
    ''' command gets at most five extra attempts of either kind before it fails.
    ''' </summary>
    Private Const RETRY_SEND As Integer = 5
    ''' <summary>
    ''' Number of close/reopen attempts WriteData makes when a write throws, before it falls back to
    ''' the retry timer.
    ''' </summary>
    Private Const RETRY_OPEN As Integer = 3
#Region "User data"
    ''' <summary>
    ''' States of one command cycle. Idle accepts SendAsync. WaitAck and WaitResponse cover the
    ''' outgoing side. The Receive* states walk an incoming frame one byte each. SendAck means a
    ''' good frame is being acknowledged. SendNack is never assigned here; NACK paths go back to
    ''' WaitResponse instead.
    ''' </summary>
    Private Enum CmdPhase As Integer
        Disconnect = 0
        Idle = 1
        WaitSendComplete = 2
        WaitAck = 3
        WaitResponse = 4
        ReceiveCommandType = 5
        ReceiveLength1 = 6
        ReceiveLength2 = 7
        ReceiveCommand = 8
        ReceiveEtx = 9
        ReceiveBcc = 10
        SendAck = 11
        SendNack = 12
    End Enum
    ''' <summary>
    ''' Read and written under mSync by SendAsync, the receive path, the write callback and all
    ''' timer handlers; Disconnect until Open succeeds.
    ''' </summary>
    Private mCmdPhase As CmdPhase = CmdPhase.Disconnect
    ''' <summary>
    ''' Snapshot of one pending command: the framed bytes for resending, the SecCommand for the
    ''' completion event, and the caller's token. Instances are dictionary keys compared by
    ''' reference.
    ''' </summary>
    Private Class CmdParam
        Private mData As Byte()
        Private mCommand As SecCommand
        Private mUserState As Object
        Public ReadOnly Property Command() As SecCommand
            Get
                Return mCommand
            End Get
        End Property
        Public ReadOnly Property UserState() As Object
            Get
                Return mUserState
            End Get
        End Property
        ''' <summary>
        ''' Returns a fresh copy each time, so a resend can't alter the stored frame. SendAsync
        ''' always builds it from a non-Nothing framed array.
        ''' </summary>
        Public ReadOnly Property Data() As Byte()
            Get
                Dim copyData(mData.Length - 1) As Byte
                Array.Copy(mData, copyData, mData.Length)
                Return copyData
            End Get
        End Property
        ''' <summary>
        ''' Clones the frame so later changes to the caller's array don't reach the resend buffer.
        ''' </summary>
        Public Sub New(ByVal Data As Byte(), ByVal Command As SecCommand, ByVal UserState As Object)
            If Data IsNot Nothing Then
                mData = DirectCast(Data.Clone, Byte())
            End If
            mCommand = Command
            mUserState = UserState
        End Sub
    End Class
    ''' <summary>
    ''' The command in flight; Nothing when idle. SendCompletionMethod clears it, and its presence
    ''' decides whether the retry timer resends or just returns to Idle.
    ''' </summary>
    Private mCmdParam As CmdParam = Nothing
    ''' <summary>
    ''' Running XOR of the command type, both length bytes, the payload and ETX of the frame being
    ''' received. It is reset on STX.
    ''' </summary>
    Private mReadBcc As Byte
    ''' <summary>
    ''' Payload bytes of the current incoming frame. WriteCompletedCallback reads it once the ACK
    ''' for that frame has been written.
    ''' </summary>
    Private mReadData As New List(Of Byte)
    ''' <summary>
    ''' Payload bytes still expected, counted down in ReceiveCommand.
    ''' </summary>
    Private mReadLen As Integer
    ''' <summary>
    ''' Holds the two length bytes in wire order until both have arrived.
    ''' </summary>
    Private mReadLenByte(1) As Byte
    Private mReadCount As Integer
    Private mReadCommandType As CommandType
    ''' <summary>
    ''' Shared retry budget for the current command. SendAsync resets it to 0; both retransmission
    ''' and NACK paths increment it and compare it against RETRY_SEND.
    ''' </summary>
    Private mRetrySend As Integer
    Private mRetryResponse As Integer
    ''' <summary>
    ''' Single lock for all protocol state. Timers, DataReceived and write callbacks run on pool
    ''' threads. Nested SyncLock from SendCompletionMethod works because Monitor locks are
    ''' reentrant.
    ''' </summary>
    Private mSync As Object = New Object
    ''' <summary>
    ''' For User and Vendor traffic, encrypt mode takes precedence over the add-sequence-number
    ''' flag. With encryption on, the sequence number is always prefixed and then encrypted along
    ''' with the payload.
    ''' </summary>
    Private mVendorEncryptMode As Boolean
    Private mUserEncryptMode As Boolean
    Private mUserCertEncryptMode As Boolean
    Private mVendorCertEncryptMode As Boolean
    Private mVendorAddSequenceNumber As Boolean
    Private mUserAddSequenceNumber As Boolean
    Private mUserCertificateKey1 As CryptKey
    Private mUserCertificateKey2 As CryptKey
    Private mUserCertificateKey3 As CryptKey
    Private mUserCertificateIv As CryptKey
    Private mUserRandomKey1 As CryptKey
    Private mUserRandomKey2 As CryptKey
    Private mUserSessionKey As CryptKey
    Private mUserSessionIv As CryptKey
    ''' <summary>
    ''' Prefixed in big-endian order by SendAsync. Nothing in this class advances it, so the caller
    ''' sets it before each command that needs a new value.
    ''' </summary>
    Private mUserSequenceNumber As UShort
    Private mVendorCertificateKey1 As CryptKey
    Private mVendorCertificateKey2 As CryptKey
    Private mVendorCertificateKey3 As CryptKey
    Private mVendorCertificateIv As CryptKey
    Private mVendorRandomKey1 As CryptKey
    Private mVendorRandomKey2 As CryptKey
    Private mVendorSessionKey As CryptKey
    Private mVendorSessionIv As CryptKey
    Private mVendorSequenceNumber As UShort
    ''' <summary>
    ''' Maps each pending CmdParam to the AsyncOperation that captured the caller's synchronization
    ''' context. An entry is removed when the command completes.
    ''' </summary>
    Private mDicAsyncOp As New Dictionary(Of CmdParam, AsyncOperation)
#End Region

#Region "Event"
    ''' <summary>
    ''' Raised through the AsyncOperation posted by SendCompletionMethod, so handlers run on the
    ''' context SendAsync was called from.
    ''' </summary>
    Public Event SendCompletedEventHandler(ByVal sender As Object, ByVal e As SendCompletedEventArgs)
    Private Delegate Sub AsyncSerialDataReceived()
    ''' <summary>
    ''' Lets Serial_DataReceived run SerialDataReceived on a pool thread via BeginInvoke instead of
    ''' on the port's event thread.
    ''' </summary>
    Private mAsyncSerialDataReceived As New AsyncSerialDataReceived(AddressOf SerialDataReceived)
#End Region

#Region "AsyncCallback"
    ''' <summary>
    ''' Result of the latest BeginWrite. Completion is handled in WriteCompletedCallback, not
    ''' through this field.
    ''' </summary>
    Private mWriteResult As IAsyncResult
    Private Structure WriteParam
        Public stream As Stream
        Public last As Boolean
    End Structure
#End Region

#Region "SerialPort"
    ''' <summary>
    ''' The port itself. Defaults are set in the constructor, and the port is closed and reopened by
    ''' the retry paths.
    ''' </summary>
    Private WithEvents Serial As New SerialPort
    ''' <summary>
    ''' Three one-shot watchdogs. Timeout covers an ACK or the rest of a partial frame, Retry
    ''' schedules a reopen and resend, and Response covers the wait for a frame's STX. None set
    ''' AutoReset here, so each handler stops its own timer and checks Enabled first.
    ''' </summary>
    Private WithEvents TimerSerialTimeout As New Timers.Timer
    Private WithEvents TimerSerialRetry As New Timers.Timer
    Private WithEvents TimerSerialResponse As New Timers.Timer
    ''' <summary>
    ''' 10 ms poll, started in Open and stopped in Close, which feeds the receive path when the port
    ''' event doesn't fire.
    ''' </summary>
    Private WithEvents TimerSerialPoll As New Timers.Timer(10)
#End Region

    Public ReadOnly Property UserRandomKey1() As CryptKey
        Get
            Return mUserRandomKey1
        End Get
    End Property
    Public ReadOnly Property UserRandomKey2() As CryptKey
        Get
            Return mUserRandomKey2
        End Get
    End Property
    Public ReadOnly Property VendorRandomKey1() As CryptKey
        Get
            Return mVendorRandomKey1
        End Get
    End Property
    Public ReadOnly Property VendorRandomKey2() As CryptKey
        Get
            Return mVendorRandomKey2
        End Get
    End Property
    Public Property UserCertificateKey1() As CryptKey
        Get
            Return mUserCertificateKey1
        End Get
        Set(ByVal value As CryptKey)
            mUserCertificateKey1 = value
        End Set
    End Property
    Public Property UserCertificateKey2() As CryptKey
        Get
            Return mUserCertificateKey2
        End Get
        Set(ByVal value As CryptKey)
            mUserCertificateKey2 = value
        End Set
    End Property
    Public Property UserCertificateKey3() As CryptKey
        Get
            Return mUserCertificateKey3
        End Get
        Set(ByVal value As CryptKey)
            mUserCertificateKey3 = value
        End Set
    End Property
    Public Property UserCertificateIv() As CryptKey
        Get
            Return mUserCertificateIv
        End Get
        Set(ByVal value As CryptKey)
            mUserCertificateIv = value
        End Set
    End Property
    Public Property VendorCertificateKey1() As CryptKey
        Get
            Return mVendorCertificateKey1
        End Get
        Set(ByVal value As CryptKey)
            mVendorCertificateKey1 = value
        End Set
    End Property
    Public Property VendorCertificateKey2() As CryptKey
        Get
            Return mVendorCertificateKey2
        End Get
        Set(ByVal value As CryptKey)
            mVendorCertificateKey2 = value
        End Set
    End Property
    Public Property VendorCertificateKey3() As CryptKey
        Get
            Return mVendorCertificateKey3
        End Get
        Set(ByVal value As CryptKey)
            mVendorCertificateKey3 = value
        End Set
    End Property
    Public Property VendorCertificateIv() As CryptKey
        Get
            Return mVendorCertificateIv
        End Get
        Set(ByVal value As CryptKey)
            mVendorCertificateIv = value
        End Set
    End Property
    ''' <summary>
    ''' SendAsync reads this value but never increments it, so each prefix carries whatever was last
    ''' assigned.
    ''' </summary>
    Public Property UserSequenceNumber() As UShort
        Get
            Return mUserSequenceNumber
        End Get
        Set(ByVal value As UShort)
            mUserSequenceNumber = value
        End Set
    End Property
    Public Property UserAddSequenceNumber() As Boolean
        Get
            Return mUserAddSequenceNumber
        End Get
        Set(ByVal value As Boolean)
            mUserAddSequenceNumber = value
        End Set
    End Property
    Public Property VendorSequenceNumber() As UShort
        Get
            Return mVendorSequenceNumber
        End Get
        Set(ByVal value As UShort)
            mVendorSequenceNumber = value
        End Set
    End Property
    Public Property VendorAddSequenceNumber() As Boolean
        Get
            Return mVendorAddSequenceNumber
        End Get
        Set(ByVal value As Boolean)
            mVendorAddSequenceNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Set nowhere in the shown members. SendAsync and OnSendCertificateSetCryptMode read it, so it
    ''' must be non-Nothing before encrypted User traffic or SetCryptMode.
    ''' </summary>
    Public ReadOnly Property UserSessionKey() As CryptKey
        Get
            Return mUserSessionKey
        End Get
    End Property
    Public Property UserSessionIv() As CryptKey
        Get
            Return mUserSessionIv
        End Get
        Set(ByVal value As CryptKey)
            mUserSessionIv = value
        End Set
    End Property
    Public ReadOnly Property VendorSessionKey() As CryptKey
        Get
            Return mVendorSessionKey
        End Get
    End Property
    Public Property VendorSessionIv() As CryptKey
        Get
            Return mVendorSessionIv
        End Get
        Set(ByVal value As CryptKey)
            mVendorSessionIv = value
        End Set
    End Property
    Public Property VendorEncryptMode() As Boolean
        Get
            Return mVendorEncryptMode
        End Get
        Set(ByVal value As Boolean)
            mVendorEncryptMode = value
        End Set
    End Property
    Public Property UserEncryptMode() As Boolean
        Get
            Return mUserEncryptMode
        End Get
        Set(ByVal value As Boolean)
            mUserEncryptMode = value
        End Set
    End Property
    Public Property UserCertEncryptMode() As Boolean
        Get
            Return mUserCertEncryptMode
        End Get
        Set(ByVal value As Boolean)
            mUserCertEncryptMode = value
        End Set
    End Property
    Public Property VendorCertEncryptMode() As Boolean
        Get
            Return mVendorCertEncryptMode
        End Get
        Set(ByVal value As Boolean)
            mVendorCertEncryptMode = value
        End Set
    End Property
    ''' <summary>
    ''' Opens the port and starts polling only from Disconnect; calling it again while open does
    ''' nothing. If Serial.Open throws, the phase stays Disconnect.
    ''' </summary>
    Public Sub Open()
        SyncLock mSync
            If mCmdPhase = CmdPhase.Disconnect Then
                Serial.Open()
                TimerSerialPoll.Start()
                mCmdPhase = CmdPhase.Idle
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Cancels any pending command first, so its caller gets a cancelled completion.
    ''' SendCompletionMethod leaves the phase Idle, and the next step then forces Disconnect.
    ''' </summary>
    Public Sub Close()
        If mCmdPhase <> CmdPhase.Disconnect Then
            SendAsyncCancel()
            SyncLock mSync
                mCmdPhase = CmdPhase.Disconnect
            End SyncLock
            TimerSerialPoll.Stop()
            If Serial.IsOpen Then
                Serial.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports False only when both the port is closed and the phase is Disconnect. While a retry
    ''' handler has the port briefly closed, it still reports True.
    ''' </summary>
    Public ReadOnly Property IsOpen() As Boolean
        Get
            If Serial.IsOpen = False AndAlso mCmdPhase = CmdPhase.Disconnect Then
                Return False
            End If
            Return True
        End Get
    End Property
    ''' <summary>
    ''' True in every phase between a SendAsync and its completion; SendAsync throws while this is
    ''' True.
    ''' </summary>
    Public ReadOnly Property IsBusy() As Boolean
        Get
            Dim ret As Boolean = False
            SyncLock mSync
                If mCmdPhase <> CmdPhase.Disconnect AndAlso _
                    mCmdPhase <> CmdPhase.Idle Then
                    ret = True
                End If
            End SyncLock
            Return ret
        End Get
    End Property
    ''' <summary>
    ''' Passes through to the SerialPort; the framework throws if PortName is changed while the port
    ''' is open.
    ''' </summary>
    Public Property PortName() As String
        Get
            Return Serial.PortName
        End Get
        Set(ByVal value As String)
            Serial.PortName = value
        End Set
    End Property
    Public Property Parity() As Parity
        Get
            Return Serial.Parity
        End Get
        Set(ByVal value As Parity)
            Serial.Parity = value
        End Set
    End Property
    Public Property StopBits() As StopBits
        Get
            Return Serial.StopBits
        End Get
        Set(ByVal value As StopBits)
            Serial.StopBits = value
        End Set
    End Property
    Public Property DataBits() As Integer
        Get
            Return Serial.DataBits
        End Get
        Set(ByVal value As Integer)
            Serial.DataBits = value
        End Set
    End Property
    Public Property BaudRate() As Integer
        Get
            Return Serial.BaudRate
        End Get
        Set(ByVal value As Integer)
            Serial.BaudRate = value
        End Set
    End Property
    ''' <summary>
    ''' DES in CBC mode with PKCS7 padding. Key and IV must each be 8 bytes. Output is always
    ''' rounded up to the next multiple of 8 with at least one pad byte: 7 bytes in gives 8 out, 8
    ''' bytes in gives 16 out.
    ''' </summary>
    Private Function EncryptUserData(ByVal inData As Byte(), ByVal key() As Byte, ByVal iv() As Byte) As Byte()
        Dim desCrypt As DES = DES.Create
        desCrypt.Key = key
        desCrypt.IV = iv
        desCrypt.Padding = PaddingMode.PKCS7
        desCrypt.Mode = CipherMode.CBC
        Dim transform As ICryptoTransform = desCrypt.CreateEncryptor
        Dim ret() As Byte = transform.TransformFinalBlock(inData, 0, inData.Length)
        Return ret
    End Function
    ''' <summary>
    ''' Reverses EncryptUserData with the same key and IV. Wrong key or corrupt data usually makes
    ''' the padding check throw, and WriteCompletedCallback catches that as excDecrypt.
    ''' </summary>
    Private Function DecryptUserData(ByVal inData As Byte(), ByVal key() As Byte, ByVal iv() As Byte) As Byte()
        Dim desCrypt As DES = DES.Create
        desCrypt.Key = key
        desCrypt.IV = iv
        desCrypt.Padding = PaddingMode.PKCS7
        desCrypt.Mode = CipherMode.CBC
        Dim transform As ICryptoTransform = desCrypt.CreateDecryptor
        Dim ret() As Byte = transform.TransformFinalBlock(inData, 0, inData.Length)
        Return ret
    End Function
    ''' <summary>
    ''' Same algorithm and parameters as EncryptUserData, kept separate for Vendor traffic.
    ''' </summary>
    Private Function EncryptVendorData(ByVal inData As Byte(), ByVal key() As Byte, ByVal iv() As Byte) As Byte()
        Dim desCrypt As DES = DES.Create
        desCrypt.Key = key
        desCrypt.IV = iv
        desCrypt.Padding = PaddingMode.PKCS7
        desCrypt.Mode = CipherMode.CBC
        Dim transform As ICryptoTransform = desCrypt.CreateEncryptor
        Dim ret() As Byte = transform.TransformFinalBlock(inData, 0, inData.Length)
        Return ret
    End Function
    ''' <summary>
    ''' Same as DecryptUserData, used for Vendor replies.
    ''' </summary>
    Private Function DecryptVendorData(ByVal inData As Byte(), ByVal key() As Byte, ByVal iv() As Byte) As Byte()
        Dim desCrypt As DES = DES.Create
        desCrypt.Key = key
        desCrypt.IV = iv
        desCrypt.Padding = PaddingMode.PKCS7
        desCrypt.Mode = CipherMode.CBC
        Dim transform As ICryptoTransform = desCrypt.CreateDecryptor
        Dim ret() As Byte = transform.TransformFinalBlock(inData, 0, inData.Length)
        Return ret
    End Function
    ''' <summary>
    ''' Starts one command and returns before any reply arrives. It builds the payload, frames it,
    ''' stores a CmdParam with its AsyncOperation, arms the per-command intervals, sets WaitAck and
    ''' writes. The result arrives later through SendCompletedEventHandler.
    ''' </summary>
    Public Sub SendAsync(ByVal Command As SecCommand, Optional ByVal UserState As Object = Nothing)
        SyncLock mSync
            If mCmdPhase = CmdPhase.Idle Then
                Dim asyncOp As AsyncOperation

                Dim data As Byte()
                Dim srcData As Byte()
                Dim encData() As Byte
                Dim param As CmdParam

                ' Must run before srcData is read, because for Certificate commands it can replace
                ' Command.Command with transformed bytes.
                OnSendCommand(Command)
                srcData = Command.Command
                encData = Nothing

                ' Clears watchdogs left from any earlier cycle, so none fires against the new
                ' command before it is written.
                TimerSerialTimeout.Stop()
                TimerSerialRetry.Stop()

                Select Case Command.CommandType
                    Case CommandType.User
                        If mUserEncryptMode Then
                            Dim temp() As Byte
                            ' The User and Vendor branches read srcData.Length and so expect a
                            ' non-Nothing payload. Example: sequence number 1 becomes bytes {0,1},
                            ' so a 3-byte payload becomes 5 bytes; encrypted, that pads to 8
                            ' bytes.
                            Dim seqNumberByte() As Byte = BitConverter.GetBytes(HostToNetworkOrder(UserSequenceNumber))
                            ReDim temp(srcData.Length + seqNumberByte.Length - 1)
                            Array.Copy(seqNumberByte, temp, seqNumberByte.Length)
                            Array.Copy(srcData, 0, temp, seqNumberByte.Length, srcData.Length)
                            encData = EncryptUserData(temp, UserSessionKey.ToByteArray, UserSessionIv.ToByteArray)
                            ' The key and IV used are stored on the command itself.
                            ' WriteCompletedCallback decrypts the reply with these, so later
                            ' changes to the session properties don't affect a reply already in
                            ' flight.
                            Command.SessionKey = UserSessionKey.ToByteArray
                            Command.SessionIv = UserSessionIv.ToByteArray
                        ElseIf mUserAddSequenceNumber Then
                            Dim temp() As Byte
                            Dim seqNumberByte() As Byte = BitConverter.GetBytes(HostToNetworkOrder(UserSequenceNumber))
                            ReDim temp(srcData.Length + seqNumberByte.Length - 1)
                            Array.Copy(seqNumberByte, temp, seqNumberByte.Length)
                            Array.Copy(srcData, 0, temp, seqNumberByte.Length, srcData.Length)
                            encData = temp
                        Else
                            ' A clone keeps the frame independent of the caller's Command array.
                            encData = DirectCast(srcData.Clone, Byte())
                        End If
                    Case CommandType.Vendor
                        If mVendorEncryptMode Then
                            Dim temp() As Byte
                            Dim seqNumberByte() As Byte = BitConverter.GetBytes(HostToNetworkOrder(VendorSequenceNumber))
                            ReDim temp(srcData.Length + seqNumberByte.Length - 1)
                            Array.Copy(seqNumberByte, temp, seqNumberByte.Length)
                            Array.Copy(srcData, 0, temp, seqNumberByte.Length, srcData.Length)
                            encData = EncryptVendorData(temp, VendorSessionKey.ToByteArray, VendorSessionIv.ToByteArray)
                            Command.SessionKey = VendorSessionKey.ToByteArray
                            Command.SessionIv = VendorSessionIv.ToByteArray
                        ElseIf mVendorAddSequenceNumber Then
                            Dim temp() As Byte
                            Dim seqNumberByte() As Byte = BitConverter.GetBytes(HostToNetworkOrder(VendorSequenceNumber))
                            ReDim temp(srcData.Length + seqNumberByte.Length - 1)
                            Array.Copy(seqNumberByte, temp, seqNumberByte.Length)
                            Array.Copy(srcData, 0, temp, seqNumberByte.Length, srcData.Length)
                            encData = temp
                        Else
                            encData = DirectCast(srcData.Clone, Byte())
                        End If
                    ' Any other command type goes out as is. A Nothing or empty payload leaves
                    ' encData Nothing, which AddCtrlCode frames with length 0.
                    Case Else
                        If Not srcData Is Nothing AndAlso srcData.Length > 0 Then
                            encData = DirectCast(srcData.Clone, Byte())
                        End If
                End Select

                ' Wraps the payload as STX, type, length, payload, ETX, BCC.
                data = AddCtrlCode(Command.CommandType, encData)
                param = New CmdParam(data, Command, UserState)
                ' CreateOperation captures the current synchronization context, so the completion
                ' event is later posted back to it.
                asyncOp = AsyncOperationManager.CreateOperation(param)
                mDicAsyncOp.Item(param) = asyncOp
                ' Retry and ack/partial-frame timeouts come from the command. TimerSerialResponse
                ' keeps the interval set in the constructor.
                TimerSerialRetry.Interval = Command.RetryInterval
                TimerSerialTimeout.Interval = Command.Timeout
                mRetrySend = 0

                ' Phase and mCmdParam are set before writing, because the write callback and any
                ' early ACK read them.
                mCmdPhase = CmdPhase.WaitAck
                mCmdParam = param

                WriteData(data)
            Else
                ' Only one command may be in flight. Calling this in any phase but Idle, including
                ' before Open, throws.
                Throw New InvalidOperationException
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Builds a frame of payload length plus 6 bytes. Example: 3 payload bytes give {STX, type, 0,
    ''' 3, d0, d1, d2, ETX, BCC}. A Nothing src gives the 6-byte frame {STX, type, 0, 0, ETX, BCC}.
    ''' </summary>
    Private Function AddCtrlCode(ByVal CommandType As CommandType, ByVal src() As Byte) As Byte()
        Dim dist() As Byte = Nothing
        Dim LenByte() As Byte
        Dim len As UShort
        If Not src Is Nothing Then
            len = src.Length
            ReDim dist(len + 5)
            Array.Copy(src, 0, dist, 4, len)
        Else
            ReDim dist(5)
            len = 0
        End If
        ' Converting to network order before GetBytes puts the high length byte first on either
        ' byte order. Length 3 gives {0, 3}, length 300 gives {1, 44}.
        LenByte = BitConverter.GetBytes(HostToNetworkOrder(len))
        dist(0) = STX
        dist(1) = CommandType
        dist(2) = LenByte(0)
        dist(3) = LenByte(1)
        dist(dist.Length - 2) = ETX
        Dim BCC As Byte = 0
        ' XOR over index 1 through ETX, so STX and the BCC slot are left out. The receive side
        ' computes mReadBcc over the same span.
        For i As Integer = 1 To dist.Length - 2
            BCC = BCC Xor dist(i)
        Next
        dist(dist.Length - 1) = BCC
        Return dist
    End Function
    ''' <summary>
    ''' Completes the pending command with cancelled set and no response. It does nothing when
    ''' nothing is in flight.
    ''' </summary>
    Public Sub SendAsyncCancel()
        SyncLock mSync
            If Not mCmdParam Is Nothing Then
                SendCompletionMethod(Nothing, Nothing, True)
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Feeds each received byte through the CmdPhase machine. It moves through ACK, frame header,
    ''' payload, ETX and BCC, and answers a good frame with ACK and a bad one with NACK. It runs
    ''' from both the DataReceived path and the poll timer; mSync serializes them.
    ''' </summary>
    Private Sub SerialDataReceived()
        Dim recvBuf(100) As Byte
        Dim total As Integer
        Dim c As Byte
        ' Any incoming byte counts as activity, so the ack/partial-frame watchdog is stopped here
        ' and re-armed at the end only if a frame is still incomplete.
        TimerSerialTimeout.Stop()
        ' While a resend is pending, input is left unread. WriteData discards the input buffer
        ' before the resend goes out.
        If TimerSerialRetry.Enabled Then
            Exit Sub
        End If
        SyncLock mSync
            Try
                Do While Serial.IsOpen AndAlso 0 < Serial.BytesToRead
                    ' Reads at most 101 bytes per pass and loops while more are waiting.
                    Dim reqLen As Integer = Math.Min(recvBuf.Length, Serial.BytesToRead)
                    total = Serial.Read(recvBuf, 0, reqLen)

                    For i As Integer = 0 To total - 1
                        c = recvBuf(i)
                        Select Case mCmdPhase
                            ' Only a bare ACK advances past WaitAck. A NACK or any other byte
                            ' schedules a full resend, and the rest of the chunk is dropped. Exit
                            ' Sub still releases mSync.
                            Case CmdPhase.WaitAck
                                If c = ACK Then
                                    mCmdPhase = CmdPhase.WaitResponse
                                    TimerSerialResponse.Start()
                                ElseIf c = NACK Then
                                    TimerSerialRetry.Start()
                                    Exit Sub
                                Else
                                    TimerSerialRetry.Start()
                                    Exit Sub
                                End If
                            ' Bytes before STX are skipped. STX resets the checksum and payload
                            ' buffer and stops the response watchdog.
                            Case CmdPhase.WaitResponse
                                If c = STX Then
                                    TimerSerialResponse.Stop()
                                    mReadBcc = 0
                                    mReadCount = 0
                                    mReadData.Clear()
                                    mCmdPhase = CmdPhase.ReceiveCommandType
                                End If
                            Case CmdPhase.ReceiveCommandType
                                mReadBcc = mReadBcc Xor c
                                mReadCommandType = c
                                mCmdPhase = CmdPhase.ReceiveLength1
                            Case CmdPhase.ReceiveLength1
                                mReadBcc = mReadBcc Xor c
                                mReadLenByte(0) = c
                                mCmdPhase = CmdPhase.ReceiveLength2
                            Case CmdPhase.ReceiveLength2
                                mReadBcc = mReadBcc Xor c
                                mReadLenByte(1) = c
                                ' The two length bytes are read high byte first: {1, 44} gives
                                ' 300. A zero length skips straight to waiting for ETX.
                                mReadLen = NetworkToHostOrder(BitConverter.ToUInt16(mReadLenByte, 0))
                                mCmdPhase = CmdPhase.ReceiveCommand
                                If mReadLen = 0 Then
                                    mCmdPhase = CmdPhase.ReceiveEtx
                                Else
                                    mCmdPhase = CmdPhase.ReceiveCommand
                                End If
                            ' Stores payload bytes until the counter reaches 0. Any bytes after
                            ' the BCC of a complete frame match no state and are ignored.
                            Case CmdPhase.ReceiveCommand
                                mReadBcc = mReadBcc Xor c
                                mReadData.Add(c)
                                mReadLen = mReadLen - 1
                                If mReadLen = 0 Then
                                    mCmdPhase = CmdPhase.ReceiveEtx
                                End If
                            ' A wrong byte where ETX belongs abandons the frame. A NACK asks the
                            ' device to resend it, and the response watchdog covers the wait.
                            Case CmdPhase.ReceiveEtx
                                mReadBcc = mReadBcc Xor c
                                If c = ETX Then
                                    mCmdPhase = CmdPhase.ReceiveBcc
                                Else
                                    TimerSerialResponse.Start()
                                    mCmdPhase = CmdPhase.WaitResponse
                                    WriteData(New Byte() {NACK})
                                End If
                            ' The checksum now covers type through ETX. A match moves to SendAck
                            ' and replies ACK; a mismatch replies NACK and waits for a fresh STX.
                            Case CmdPhase.ReceiveBcc
                                Dim retByte(0) As Byte
                                If mReadBcc = c Then
                                    mCmdPhase = CmdPhase.SendAck
                                    retByte(0) = ACK
                                Else
                                    TimerSerialResponse.Start()
                                    mCmdPhase = CmdPhase.WaitResponse
                                    retByte(0) = NACK
                                End If
                                ' The reply is delivered only after this ACK write completes;
                                ' WriteCompletedCallback picks it up in the SendAck phase.
                                WriteData(retByte)
                        End Select
                    Next
                Loop

                ' If the data stopped mid-frame, the timeout watchdog is re-armed. When it fires,
                ' TimerSerialTimeout_Elapsed sends a NACK or gives up.
                If CmdPhase.ReceiveCommand = mCmdPhase _
                    OrElse CmdPhase.ReceiveCommandType = mCmdPhase _
                    OrElse CmdPhase.ReceiveEtx = mCmdPhase _
                    OrElse CmdPhase.ReceiveLength1 = mCmdPhase _
                    OrElse CmdPhase.ReceiveLength2 = mCmdPhase _
                    OrElse CmdPhase.ReceiveBcc = mCmdPhase Then

                    TimerSerialTimeout.Start()
                End If

            Catch ex As Exception
                ' Any read or parse failure is treated like a lost exchange and leads to a reopen
                ' and resend through the retry timer.
                TimerSerialRetry.Start()
            End Try
        End SyncLock
    End Sub
    ''' <summary>
    ''' Ends the BeginInvoke started in Serial_DataReceived; EndInvoke rethrows anything
    ''' SerialDataReceived let escape.
    ''' </summary>
    Private Sub SerialDataReceivedResult(ByVal result As IAsyncResult)
        Dim ar As AsyncResult = CType(result, AsyncResult)
        Dim d As AsyncSerialDataReceived = CType(ar.AsyncDelegate, AsyncSerialDataReceived)
        d.EndInvoke(result)
    End Sub
    ' Mono never raises DataReceived: this poll runs the same receive path once bytes have arrived.
    Private Sub TimerSerialPoll_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerSerialPoll.Elapsed
        ' Checking for waiting bytes first matters, because SerialDataReceived stops
        ' TimerSerialTimeout on entry. Calling it on every 10 ms tick would keep that watchdog
        ' from ever firing.
        If Serial.IsOpen AndAlso 0 < Serial.BytesToRead Then
            SerialDataReceived()
        End If
    End Sub
    ''' <summary>
    ''' Hands the work to a pool thread so the port's event thread returns at once.
    ''' </summary>
    Private Sub Serial_DataReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles Serial.DataReceived
        mAsyncSerialDataReceived.BeginInvoke(AddressOf SerialDataReceivedResult, Nothing)
    End Sub
    ''' <summary>
    ''' Runs when a BeginWrite finishes. After a command frame it arms the ack watchdog. After the
    ''' ACK for a good reply it strips or decrypts the payload and completes the command. Writes in
    ''' other phases, such as NACKs and resends, need nothing more here.
    ''' </summary>
    Private Sub WriteCompletedCallback(ByVal result As IAsyncResult)
        Try
            Dim stream As Stream = CType(result.AsyncState, Stream)
            stream.EndWrite(result)

            SyncLock mSync
                ' Arming the watchdog only after the frame is fully written keeps slow writes from
                ' counting against the ack timeout.
                If mCmdPhase = CmdPhase.WaitAck Then
                    mCmdPhase = CmdPhase.WaitAck
                    TimerSerialTimeout.Start()
                ElseIf mCmdPhase = CmdPhase.SendAck Then
                    Dim recvCommand As SecResponse
                    Dim commandData() As Byte = Nothing
                    ' The payload is copied to an array; ToArray yields an empty array for a
                    ' zero-length frame.
                    Dim rcvData() As Byte = mReadData.ToArray
                    Dim seqNumber As UShort = 0
                    Dim excDecrypt As Exception = Nothing

                    Select Case mReadCommandType
                        Case CommandType.User
                            Try
                                ' Encrypted replies are decrypted with the key and IV saved on the
                                ' command at send time. The first two plaintext bytes are a
                                ' big-endian sequence number and the rest is the command data.
                                If mUserEncryptMode Then
                                    Dim decByteArray() As Byte = Nothing
                                    decByteArray = DecryptUserData(rcvData, mCmdParam.Command.SessionKey, mCmdParam.Command.SessionIv)
                                    ' A plaintext shorter than the 2-byte sequence number can't
                                    ' hold one. It is reported as InvalidDataException and
                                    ' completes the command with that error.
                                    If decByteArray Is Nothing OrElse decByteArray.Length < Marshal.SizeOf(GetType(UShort)) Then
                                        Throw New InvalidDataException()
                                    End If
                                    ' Example: decrypted bytes {0, 7, 9, 8} give sequence number 7
                                    ' and command data {9, 8}.
                                    seqNumber = NetworkToHostOrder(BitConverter.ToUInt16(decByteArray, 0))
                                    ReDim commandData(decByteArray.Length - Marshal.SizeOf(GetType(UShort)) - 1)
                                    Array.Copy(decByteArray, Marshal.SizeOf(GetType(UShort)), commandData, 0, _
                                        decByteArray.Length - Marshal.SizeOf(GetType(UShort)))
                                ElseIf mUserAddSequenceNumber Then
                                    ' Without encryption the same 2-byte prefix is expected in the
                                    ' clear and stripped the same way.
                                    If rcvData Is Nothing OrElse rcvData.Length < Marshal.SizeOf(GetType(UShort)) Then
                                        Throw New InvalidDataException()
                                    End If
                                    seqNumber = NetworkToHostOrder(BitConverter.ToUInt16(rcvData, 0))
                                    ReDim commandData(rcvData.Length - Marshal.SizeOf(GetType(UShort)) - 1)
                                    Array.Copy(rcvData, Marshal.SizeOf(GetType(UShort)), commandData, 0, _
                                        rcvData.Length - Marshal.SizeOf(GetType(UShort)))
                                Else
                                    ' With neither mode set, the payload is copied unchanged.
                                    If Not rcvData Is Nothing Then
                                        ReDim commandData(rcvData.Length - 1)
                                        Array.Copy(rcvData, 0, commandData, 0, rcvData.Length)
                                    End If
                                End If
                            Catch ex As Exception
                                ' Decode errors don't abort completion. The command still
                                ' completes, with a response built from whatever commandData holds
                                ' and the exception attached.
                                excDecrypt = ex
                            End Try
                        ' Vendor replies follow the same three-way rule, using the vendor flags.
                        Case CommandType.Vendor
                            Try
                                If mVendorEncryptMode Then
                                    Dim decByteArray() As Byte = Nothing
                                    decByteArray = DecryptVendorData(rcvData, mCmdParam.Command.SessionKey, mCmdParam.Command.SessionIv)
                                    If decByteArray Is Nothing OrElse decByteArray.Length < Marshal.SizeOf(GetType(UShort)) Then
                                        Throw New InvalidDataException()
                                    End If
                                    seqNumber = NetworkToHostOrder(BitConverter.ToUInt16(decByteArray, 0))
                                    ReDim commandData(decByteArray.Length - Marshal.SizeOf(GetType(UShort)) - 1)
                                    Array.Copy(decByteArray, Marshal.SizeOf(GetType(UShort)), commandData, 0, _
                                        decByteArray.Length - Marshal.SizeOf(GetType(UShort)))
                                ElseIf mVendorAddSequenceNumber Then
                                    If rcvData Is Nothing OrElse rcvData.Length < Marshal.SizeOf(GetType(UShort)) Then
                                        Throw New InvalidDataException()
                                    End If
                                    seqNumber = NetworkToHostOrder(BitConverter.ToUInt16(rcvData, 0))
                                    ReDim commandData(rcvData.Length - Marshal.SizeOf(GetType(UShort)) - 1)
                                    Array.Copy(rcvData, Marshal.SizeOf(GetType(UShort)), commandData, 0, _
                                        rcvData.Length - Marshal.SizeOf(GetType(UShort)))
                                Else
                                    If Not rcvData Is Nothing Then
                                        ReDim commandData(rcvData.Length - 1)
                                        Array.Copy(rcvData, 0, commandData, 0, rcvData.Length)
                                    End If
                                End If
                            Catch ex As Exception
                                excDecrypt = ex
                            End Try
                        Case Else
                            ' Other reply types, such as Certificate, are passed through
                            ' unchanged.
                            If Not rcvData Is Nothing Then
                                ReDim commandData(rcvData.Length - 1)
                                Array.Copy(rcvData, 0, commandData, 0, rcvData.Length)
                            End If
                    End Select
                    ' The response takes its type from the received frame, not from the command
                    ' that was sent.
                    recvCommand = New SecResponse(mReadCommandType, commandData)
                    ' Called while holding mSync; SendCompletionMethod re-enters the lock and
                    ' posts the event.
                    SendCompletionMethod(recvCommand, excDecrypt, False)

                End If

            End SyncLock
        Catch ex As TimeoutException
            ' A write timeout is handled like a lost frame, with a reopen and resend, not a
            ' failure.
            TimerSerialRetry.Start()
            Return
        Catch ex As Exception
            ' Any other write error ends the command with that exception and no response.
            SendCompletionMethod(Nothing, ex, False)
        End Try
    End Sub
    ''' <summary>
    ''' Starts an asynchronous write of Data. If the write throws, it closes and reopens the port up
    ''' to RETRY_OPEN times. When all attempts fail, or the port is closed, recovery is left to the
    ''' retry timer.
    ''' </summary>
    Private Sub WriteData(ByVal Data As Byte())
        Dim cnt As Integer = 0
        While cnt < RETRY_OPEN
            Try
                SyncLock mSync
                    ' A closed port isn't reopened here; TimerSerialRetry_Elapsed does that and
                    ' resends mCmdParam.Data.
                    If Serial.IsOpen Then
                        Dim strm As Stream = Nothing
                        strm = Serial.BaseStream
                        ' Drops unread input before each write, so bytes left from an earlier
                        ' frame or attempt can't be read as the reply to this one.
                        Serial.DiscardInBuffer()
                        If Not strm Is Nothing Then
                            ' The stream is passed as state so WriteCompletedCallback can call
                            ' EndWrite on it.
                            mWriteResult = strm.BeginWrite(Data, 0, Data.Length, _
                                AddressOf WriteCompletedCallback, strm)
                        End If
                        Exit While
                    Else
                        TimerSerialRetry.Start()
                        Exit Sub
                    End If
                End SyncLock
            Catch ex As Exception
                ' Recovery after a throw: close, pause 100 ms, reopen, ignore failures in either
                ' step, then try the write again.
                Try
                    Serial.Close()
                Catch
                End Try
                Thread.Sleep(100)
                Try
                    Serial.Open()
                Catch
                End Try
                cnt += 1
                ' After the third failed attempt the loop exits, and the retry timer takes over.
                If cnt = RETRY_OPEN Then
                    TimerSerialRetry.Start()
                End If
            End Try
        End While

    End Sub
    ''' <summary>
    ''' Transforms a successful Pass1 certificate reply before it reaches the caller. The first 8
    ''' bytes of ControlKey are TripleDES-decrypted with UserCertificateKey1 followed by Key2, or
    ''' copied as they are when certificate encryption is off. The result is written back and the
    ''' response rebuilt. ControlKey needs at least 8 bytes.
    ''' </summary>
    Private Sub OnRecvCertificatePass1(ByRef cmd As SecResponse)
        Dim response As SecCommandBuilder.CommandError = cmd.Command.Error
        Dim certPass1 As SecResponse.CertificateResponse_Pass1 = Nothing
        Dim success As Boolean = False
        Try
            ' If the parsed response is not the Pass1 type, the cast fails, success stays False
            ' and cmd is left untouched.
            certPass1 = DirectCast(cmd.Command, SecResponse.CertificateResponse_Pass1)
            success = True
        Catch e As Exception
        End Try
        If response = SecCommandBuilder.CommandError.Success Then
            If success Then
                Dim decResponseData() As Byte = Nothing

                ' Two-key TripleDES: the 16-byte key is Key1's 8 bytes followed by Key2's, in ECB
                ' with no padding, so exactly one 8-byte block is decrypted.
                If UserCertEncryptMode Then
                    Dim key(15) As Byte
                    Dim iv(7) As Byte
                    Dim tdes As TripleDES
                    Dim trans As ICryptoTransform

                    tdes = TripleDES.Create
                    mUserCertificateKey1.GetBytes(key, 0)
                    mUserCertificateKey2.GetBytes(key, 8)
                    mUserCertificateIv.GetBytes(iv, 0)

                    tdes.Key = key
                    tdes.IV = iv
                    tdes.Mode = CipherMode.ECB
                    tdes.Padding = PaddingMode.None

                    trans = tdes.CreateDecryptor
                    decResponseData = trans.TransformFinalBlock(certPass1.ControlKey, 0, 8)
                Else
                    ReDim decResponseData(7)
                    Array.Copy(certPass1.ControlKey, decResponseData, 8)
                End If
                ' Only the first 8 bytes are replaced. Any longer ControlKey keeps its remaining
                ' bytes.
                If certPass1.ControlKey.Length > 0 Then
                    Array.Copy(decResponseData, certPass1.ControlKey, _
                        Math.Min(decResponseData.Length, certPass1.ControlKey.Length))
                End If
                ' Serializing the modified structure and replacing cmd makes the change visible
                ' through the ByRef parameter to SendCompletionMethod.
                Dim edata() As Byte = SecResponse.GetBytes(certPass1)
                cmd = New SecResponse(CommandType.Certificate, edata)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same shape as OnRecvCertificatePass1 for the Pass2 reply, with a different key order.
    ''' </summary>
    Private Sub OnRecvCertificatePass2(ByRef cmd As SecResponse)
        Dim response As SecCommandBuilder.CommandError = cmd.Command.Error
        Dim certPass2 As SecResponse.CertificateResponse_Pass2 = Nothing
        Dim success As Boolean = False
        Try
            certPass2 = DirectCast(cmd.Command, SecResponse.CertificateResponse_Pass2)
            success = True
        Catch e As Exception
        End Try
        If response = SecCommandBuilder.CommandError.Success Then
            If success Then
                Dim decResponseData(7) As Byte

                If UserCertEncryptMode Then
                    Dim key(15) As Byte
                    Dim iv(7) As Byte
                    Dim tdes As TripleDES
                    Dim trans As ICryptoTransform

                    tdes = TripleDES.Create
                    ' Key order here is Key3 then Key1, unlike Pass1's Key1 then Key2.
                    mUserCertificateKey3.GetBytes(key, 0)
                    mUserCertificateKey1.GetBytes(key, 8)
                    mUserCertificateIv.GetBytes(iv, 0)

                    tdes.Key = key
                    tdes.IV = iv
                    tdes.Mode = CipherMode.ECB
                    tdes.Padding = PaddingMode.None

                    trans = tdes.CreateDecryptor
                    decResponseData = trans.TransformFinalBlock(certPass2.ControlKey, 0, 8)
                Else
                    Array.Copy(certPass2.ControlKey, decResponseData, 8)
                End If
                If certPass2.ControlKey.Length > 0 Then
                    Array.Copy(decResponseData, certPass2.ControlKey, _
                        Math.Min(decResponseData.Length, certPass2.ControlKey.Length))
                End If

                Dim edata() As Byte = SecResponse.GetBytes(certPass2)
                cmd = New SecResponse(CommandType.Certificate, edata)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Vendor counterpart of OnRecvCertificatePass1: VendorCertEncryptMode and
    ''' VendorCertificateKey1 followed by Key2.
    ''' </summary>
    Private Sub OnRecvCertificateVendorPass1(ByRef cmd As SecResponse)
        Dim response As SecCommandBuilder.CommandError = cmd.Command.Error
        Dim certPass1 As SecResponse.CertificateResponse_VendorPass1 = Nothing
        Dim success As Boolean = False
        Try
            certPass1 = DirectCast(cmd.Command, SecResponse.CertificateResponse_VendorPass1)
            success = True
        Catch e As Exception
        End Try
        If response = SecCommandBuilder.CommandError.Success Then
            If success Then
                Dim decResponseData() As Byte = Nothing

                If VendorCertEncryptMode Then
                    Dim key(15) As Byte
                    Dim iv(7) As Byte
                    Dim tdes As TripleDES
                    Dim trans As ICryptoTransform

                    tdes = TripleDES.Create
                    mVendorCertificateKey1.GetBytes(key, 0)
                    mVendorCertificateKey2.GetBytes(key, 8)
                    mVendorCertificateIv.GetBytes(iv, 0)

                    tdes.Key = key
                    tdes.IV = iv
                    tdes.Mode = CipherMode.ECB
                    tdes.Padding = PaddingMode.None

                    trans = tdes.CreateDecryptor
                    decResponseData = trans.TransformFinalBlock(certPass1.ControlKey, 0, 8)
                Else
                    ReDim decResponseData(7)
                    Array.Copy(certPass1.ControlKey, decResponseData, 8)
                End If
                If certPass1.ControlKey.Length > 0 Then
                    Array.Copy(decResponseData, certPass1.ControlKey, _
                        Math.Min(decResponseData.Length, certPass1.ControlKey.Length))
                End If

                Dim edata() As Byte = SecResponse.GetBytes(certPass1)
                cmd = New SecResponse(CommandType.Certificate, edata)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Vendor counterpart of OnRecvCertificatePass2: VendorCertificateKey3 followed by Key1.
    ''' </summary>
    Private Sub OnRecvCertificateVendorPass2(ByRef cmd As SecResponse)
        Dim response As SecCommandBuilder.CommandError = cmd.Command.Error
        Dim certPass2 As SecResponse.CertificateResponse_VendorPass2 = Nothing
        Dim success As Boolean = False
        Try
            certPass2 = DirectCast(cmd.Command, SecResponse.CertificateResponse_VendorPass2)
            success = True
        Catch e As Exception
        End Try
        If response = SecCommandBuilder.CommandError.Success Then
            If success Then
                Dim decResponseData(7) As Byte

                If VendorCertEncryptMode Then
                    Dim key(15) As Byte
                    Dim iv(7) As Byte
                    Dim tdes As TripleDES
                    Dim trans As ICryptoTransform

                    tdes = TripleDES.Create
                    mVendorCertificateKey3.GetBytes(key, 0)
                    mVendorCertificateKey1.GetBytes(key, 8)
                    mVendorCertificateIv.GetBytes(iv, 0)

                    tdes.Key = key
                    tdes.IV = iv
                    tdes.Mode = CipherMode.ECB
                    tdes.Padding = PaddingMode.None

                    trans = tdes.CreateDecryptor
                    decResponseData = trans.TransformFinalBlock(certPass2.ControlKey, 0, 8)
                Else
                    Array.Copy(certPass2.ControlKey, decResponseData, 8)
                End If
                If certPass2.ControlKey.Length > 0 Then
                    Array.Copy(decResponseData, certPass2.ControlKey, _
                        Math.Min(decResponseData.Length, certPass2.ControlKey.Length))
                End If
                Dim edata() As Byte = SecResponse.GetBytes(certPass2)
                cmd = New SecResponse(CommandType.Certificate, edata)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Picks the per-subcommand transform from the parsed response's command code. The other
    ''' subcommands pass through unchanged.
    ''' </summary>
    Private Sub OnRecvCertificate(ByRef cmd As SecResponse)
        If Not cmd.Command Is Nothing Then
            Dim cert As SecResponse.IResponse = cmd.Command
            Select Case cert.Command
                Case SecCommandBuilder.CertificateCommand.SetCryptMode
                Case SecCommandBuilder.CertificateCommand.Pass1
                    Me.OnRecvCertificatePass1(cmd)
                Case SecCommandBuilder.CertificateCommand.Pass2
                    Me.OnRecvCertificatePass2(cmd)
                Case SecCommandBuilder.CertificateCommand.GetCryptMode
                Case SecCommandBuilder.CertificateCommand.VendorClearCryptMode
                Case SecCommandBuilder.CertificateCommand.VendorGetCryptMode
                Case SecCommandBuilder.CertificateCommand.VendorPass1
                    OnRecvCertificateVendorPass1(cmd)
                Case SecCommandBuilder.CertificateCommand.VendorPass2
                    OnRecvCertificateVendorPass2(cmd)
                Case SecCommandBuilder.CertificateCommand.VendorSetCryptMode
                Case Else
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Only Certificate responses are rewritten; Nothing and every other type pass through
    ''' unchanged.
    ''' </summary>
    Private Sub OnRecvCommand(ByRef cmd As SecResponse)
        If Not cmd Is Nothing Then
            Select Case cmd.CommandType
                Case CommandType.Certificate
                    Me.OnRecvCertificate(cmd)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Encrypts bytes 2 to 9 and 10 to 17 of an outgoing Pass2 command as two separate ECB blocks
    ''' under UserCertificateKey2 followed by Key3. The 2-byte subcommand code stays in the clear.
    ''' The command must be at least 18 bytes.
    ''' </summary>
    Private Sub OnSendCertificatePass2(ByVal cmd As SecCommand)
        Dim srcData() As Byte = cmd.Command
        Dim key(15) As Byte
        If UserCertEncryptMode Then
            Dim tdes As TripleDES = TripleDES.Create
            mUserCertificateKey2.GetBytes(key, 0)
            mUserCertificateKey3.GetBytes(key, 8)
            tdes.Padding = PaddingMode.None
            tdes.Mode = CipherMode.ECB
            tdes.Key = key
            tdes.IV = UserCertificateIv.ToByteArray
            tdes.Padding = PaddingMode.None
            tdes.Mode = CipherMode.ECB

            Dim trans As ICryptoTransform = tdes.CreateEncryptor
            Dim encData() As Byte
            ' Each 8-byte block is encrypted and copied back over its own position, so the array
            ' keeps its length.
            encData = trans.TransformFinalBlock(srcData, 2, 8)
            Array.Copy(encData, 0, srcData, 2, 8)
            encData = trans.TransformFinalBlock(srcData, 10, 8)
            Array.Copy(encData, 0, srcData, 10, 8)
        End If
        ' Storing srcData back ensures the encrypted bytes reach the command whether or not the
        ' getter returned a copy.
        cmd.Command = srcData
    End Sub

    ''' <summary>
    ''' Vendor counterpart of OnSendCertificatePass2, keyed by VendorCertificateKey2 followed by
    ''' Key3.
    ''' </summary>
    Private Sub OnSendCertificateVendorPass2(ByVal cmd As SecCommand)
        Dim srcData() As Byte = cmd.Command
        If VendorCertEncryptMode Then
            Dim key(15) As Byte
            Dim tdes As TripleDES = TripleDES.Create
            mVendorCertificateKey2.GetBytes(key, 0)
            mVendorCertificateKey3.GetBytes(key, 8)
            tdes.Padding = PaddingMode.None
            tdes.Mode = CipherMode.ECB
            tdes.Key = key
            tdes.IV = VendorCertificateIv.ToByteArray
            tdes.Padding = PaddingMode.None
            tdes.Mode = CipherMode.ECB

            Dim trans As ICryptoTransform = tdes.CreateEncryptor
            Dim encData() As Byte
            encData = trans.TransformFinalBlock(srcData, 2, 8)
            Array.Copy(encData, 0, srcData, 2, 8)
            encData = trans.TransformFinalBlock(srcData, 10, 8)
            Array.Copy(encData, 0, srcData, 10, 8)
        End If
        cmd.Command = srcData
    End Sub
    ''' <summary>
    ''' Places the user session key at byte offset 3 of an outgoing SetCryptMode command. When
    ''' certificate encryption is on, it then encrypts bytes 3 to 35 under RandomKey1 followed by
    ''' RandomKey2. Commands shorter than 36 bytes are left exactly as they are.
    ''' </summary>
    Private Sub OnSendCertificateSetCryptMode(ByVal cmd As SecCommand)
        Dim srcData() As Byte = cmd.Command

        If UserCertEncryptMode Then
            If srcData.Length >= 36 Then
                Dim key(15) As Byte
                mUserRandomKey1.GetBytes(key, 0)
                mUserRandomKey2.GetBytes(key, 8)

                Dim tdes As TripleDES = TripleDES.Create
                tdes.Key = key
                tdes.IV = mUserSessionIv.ToByteArray
                tdes.Mode = CipherMode.ECB
                tdes.Padding = PaddingMode.PKCS7
                Dim trans As ICryptoTransform = tdes.CreateEncryptor

                Dim encUserKey1() As Byte

                ' The session key is written first so the encrypted span covers it.
                mUserSessionKey.GetBytes(srcData, 3)
                ' 33 bytes with PKCS7 padding give 40 bytes of ciphertext, so the new command is 3
                ' header bytes plus 40, or 43 bytes. Any source bytes past index 35 are not
                ' carried over.
                encUserKey1 = trans.TransformFinalBlock(srcData, 3, 33)
                Dim edata(2 + encUserKey1.Length) As Byte

                edata(0) = srcData(0)
                edata(1) = srcData(1)
                edata(2) = srcData(2)

                Array.Copy(encUserKey1, 0, edata, 3, encUserKey1.Length)
                cmd.Command = edata
            End If
        Else
            ' Without certificate encryption, the session key is inserted in place and the length
            ' stays the same.
            If srcData.Length >= 36 Then
                mUserSessionKey.GetBytes(srcData, 3)
                cmd.Command = srcData
            End If
        End If
    End Sub
    ''' <summary>
    ''' Vendor counterpart of OnSendCertificateSetCryptMode, using vendor random keys, session key
    ''' and flag.
    ''' </summary>
    Private Sub OnSendCertificateVendorSetCryptMode(ByVal cmd As SecCommand)
        Dim srcData() As Byte = cmd.Command

        If VendorCertEncryptMode Then
            If srcData.Length >= 36 Then
                Dim key(15) As Byte
                mVendorRandomKey1.GetBytes(key, 0)
                mVendorRandomKey2.GetBytes(key, 8)

                Dim tdes As TripleDES = TripleDES.Create
                tdes.Key = key
                tdes.IV = mVendorSessionIv.ToByteArray
                tdes.Mode = CipherMode.ECB
                tdes.Padding = PaddingMode.PKCS7
                Dim trans As ICryptoTransform = tdes.CreateEncryptor

                Dim encVendorKey1() As Byte

                mVendorSessionKey.GetBytes(srcData, 3)
                encVendorKey1 = trans.TransformFinalBlock(srcData, 3, 33)
                Dim edata(2 + encVendorKey1.Length) As Byte

                edata(0) = srcData(0)
                edata(1) = srcData(1)
                edata(2) = srcData(2)

                Array.Copy(encVendorKey1, 0, edata, 3, encVendorKey1.Length)
                cmd.Command = edata
            End If
        Else
            If srcData.Length >= 36 Then
                mVendorSessionKey.GetBytes(srcData, 3)
                cmd.Command = srcData
            End If
        End If
    End Sub
    ''' <summary>
    ''' The first two bytes of a certificate command are read big-endian as the subcommand code.
    ''' Example: {0, 5} gives 5. Payloads under 2 bytes are not touched.
    ''' </summary>
    Private Sub OnSendCertificate(ByVal cmd As SecCommand)
        Dim srcData() As Byte = cmd.Command

        If Not srcData Is Nothing AndAlso srcData.Length >= 2 Then
            Dim sCmd As SecCommandBuilder.CertificateCommand = NetworkToHostOrder(BitConverter.ToUInt16(srcData, 0))
            Select Case sCmd
                Case SecCommandBuilder.CertificateCommand.Pass1
                Case SecCommandBuilder.CertificateCommand.Pass2
                    OnSendCertificatePass2(cmd)
                Case SecCommandBuilder.CertificateCommand.GetCryptMode
                Case SecCommandBuilder.CertificateCommand.SetCryptMode
                    OnSendCertificateSetCryptMode(cmd)
                Case SecCommandBuilder.CertificateCommand.VendorPass1
                Case SecCommandBuilder.CertificateCommand.VendorPass2
                    OnSendCertificateVendorPass2(cmd)
                Case SecCommandBuilder.CertificateCommand.VendorClearCryptMode
                Case SecCommandBuilder.CertificateCommand.VendorGetCryptMode
                Case SecCommandBuilder.CertificateCommand.VendorSetCryptMode
                    OnSendCertificateVendorSetCryptMode(cmd)
                Case Else
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Called by SendAsync before framing. Only Certificate commands are rewritten; everything else
    ''' goes out unchanged.
    ''' </summary>
    Private Sub OnSendCommand(ByVal cmd As SecCommand)
        If Not cmd Is Nothing Then
            Select Case cmd.CommandType
                Case CommandType.Certificate
                    Me.OnSendCertificate(cmd)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Single exit for every command outcome: reply, error, timeout or cancel. It stops all three
    ''' watchdogs, rewrites certificate replies, and removes the command and its AsyncOperation. It
    ''' then returns to Idle and posts the completion to the caller's context.
    ''' </summary>
    Private Sub SendCompletionMethod(ByVal RecvCommand As SecResponse, ByVal e As Exception, ByVal cancelled As Boolean)
        Dim eventArgs As SendCompletedEventArgs = Nothing
        Dim asyncOp As AsyncOperation = Nothing

        TimerSerialTimeout.Stop()
        TimerSerialRetry.Stop()
        TimerSerialResponse.Stop()
        ' Certificate replies are transformed before the event arguments are built, so handlers
        ' see the rewritten response.
        OnRecvCommand(RecvCommand)

        SyncLock mSync
            ' With no command pending there is no AsyncOperation, so nothing is posted even if a
            ' response exists.
            If mCmdParam Is Nothing Then
                If Not RecvCommand Is Nothing Then
                    eventArgs = New SendCompletedEventArgs(Nothing, RecvCommand, e, cancelled, Nothing)
                End If
            Else
                eventArgs = New SendCompletedEventArgs(mCmdParam.Command, RecvCommand, e, cancelled, mCmdParam.UserState)
                If Not mCmdParam Is Nothing Then
                    If mDicAsyncOp.ContainsKey(mCmdParam) Then
                        asyncOp = mDicAsyncOp.Item(mCmdParam)
                        mDicAsyncOp.Remove(mCmdParam)
                    End If
                    mCmdParam = Nothing
                End If
            End If
            ' Idle is set before the event is posted, so a handler that calls SendAsync from its
            ' own context finds the port free.
            mCmdPhase = CmdPhase.Idle
        End SyncLock
        If Not asyncOp Is Nothing Then
            ' PostOperationCompleted also ends the AsyncOperation; each operation is posted at
            ' most once, because its entry was removed above.
            asyncOp.PostOperationCompleted(Me.onSendCompletedDelegate, eventArgs)
        End If
    End Sub
    ''' <summary>
    ''' Runs on the caller's context and forwards non-Nothing arguments to the overridable raiser.
    ''' </summary>
    Private Sub SendCompleted(ByVal operationState As Object)
        Dim args As SendCompletedEventArgs = CType(operationState, SendCompletedEventArgs)
        If Not args Is Nothing Then
            OnSendCompleted(args)
        End If
    End Sub
    Protected Overridable Sub OnSendCompleted(ByVal e As SendCompletedEventArgs)
        RaiseEvent SendCompletedEventHandler(Me, e)
    End Sub
    ''' <summary>
    ''' Called from the constructor, so an override runs before the derived class's own constructor
    ''' body.
    ''' </summary>
    Protected Overridable Sub InitializeDelegates()
        Me.onSendCompletedDelegate = New SendOrPostCallback(AddressOf Me.SendCompleted)
    End Sub
    ''' <summary>
    ''' Defaults: COM1 at 9600 baud with RTS handshaking, 5 s ack/partial-frame timeout, 2 s before
    ''' a resend, 10 s to wait for a reply's STX. SendAsync overrides the first two per command.
    ''' </summary>
    Public Sub New()
        Serial.PortName = "COM1"
        Serial.BaudRate = 9600
        Serial.Handshake = Handshake.RequestToSend
        TimerSerialTimeout.Stop()
        TimerSerialTimeout.Interval = 5000
        TimerSerialRetry.Stop()
        TimerSerialRetry.Interval = 2000
        TimerSerialResponse.Stop()
        TimerSerialResponse.Interval = 10000
        InitializeDelegates()
    End Sub
    Private onSendCompletedDelegate As SendOrPostCallback
    ''' <summary>
    ''' Fires when no ACK arrived after a frame was written, or when a partial frame stalled. A
    ''' missing ACK leads to a resend. A stalled frame gets a NACK while the retry budget lasts,
    ''' then fails with ReceiveTimeoutException.
    ''' </summary>
    Private Sub TimerSerialTimeout_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerSerialTimeout.Elapsed
        SyncLock mSync
            ' Skips an Elapsed that was already queued when another thread stopped the timer.
            If Not TimerSerialTimeout.Enabled Then
                Exit Sub
            End If
            TimerSerialTimeout.Stop()
            If mCmdPhase = CmdPhase.WaitAck Then
                ' retry
                TimerSerialRetry.Start()
            Else
                ' A NACK goes back to WaitResponse under the response watchdog and uses one unit
                ' of the shared budget. Example: with mRetrySend at 4, one more NACK is sent; at
                ' 5, the command fails.
                If mRetrySend < RETRY_SEND Then
                    Dim data() As Byte
                    ReDim data(0)
                    data(0) = NACK
                    mRetrySend += 1
                    TimerSerialResponse.Start()
                    mCmdPhase = CmdPhase.WaitResponse
                    WriteData(data)
                Else
                    Dim timeout As ReceiveTimeoutException = New ReceiveTimeoutException
                    SendCompletionMethod(Nothing, timeout, False)
                End If
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Runs after any lost or rejected exchange. It closes the port, pauses 100 ms and reopens it,
    ''' then resends the stored frame while the budget lasts. Otherwise it fails the command with a
    ''' send or receive timeout, depending on whether an ACK was ever seen.
    ''' </summary>
    Private Sub TimerSerialRetry_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerSerialRetry.Elapsed
        SyncLock mSync
            If Not TimerSerialRetry.Enabled Then
                Exit Sub
            End If
            TimerSerialRetry.Stop()

            Try
                ' Close and Open failures are ignored here; a port that stays closed sends
                ' WriteData back to this timer on the next attempt.
                Serial.Close()
            Catch ex As Exception
            End Try
            Thread.Sleep(100)
            Try
                Serial.Open()
            Catch ex As Exception
            End Try

            ' retry
            If Not mCmdParam Is Nothing Then
                ' The stored frame is resent unchanged, with the same sequence number and
                ' ciphertext, and the cycle restarts from WaitAck.
                If mRetrySend < RETRY_SEND Then
                    mRetrySend += 1
                    mCmdPhase = CmdPhase.WaitAck
                    WriteData(mCmdParam.Data)
                ElseIf mCmdPhase = CmdPhase.WaitAck Then
                    ' Budget spent while still in WaitAck means the device never acknowledged the
                    ' command.
                    Dim timeout As SendTimeoutException = New SendTimeoutException
                    SendCompletionMethod(Nothing, timeout, False)
                Else
                    ' Budget spent after an ACK means the command was accepted but no valid reply
                    ' arrived.
                    Dim timeout As ReceiveTimeoutException = New ReceiveTimeoutException
                    SendCompletionMethod(Nothing, timeout, False)
                End If

            Else
                ' Without a pending command there is nothing to resend, so the port is just
                ' returned to Idle.
                mCmdPhase = CmdPhase.Idle
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Fires when an ACK arrived but no STX followed within the response interval. It reopens the
    ''' port and asks for the reply again with a NACK while the shared budget lasts, then fails with
    ''' ReceiveTimeoutException.
    ''' </summary>
    Private Sub TimerSerialResponse_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerSerialResponse.Elapsed
        SyncLock mSync
            If Not TimerSerialResponse.Enabled Then
                Exit Sub
            End If

            TimerSerialResponse.Stop()

            Try
                Serial.Close()
            Catch ex As Exception
            End Try
            Thread.Sleep(100)
            Try
                Serial.Open()
            Catch ex As Exception
            End Try

            ' retry
            If mCmdPhase = CmdPhase.WaitResponse Then
                ' Only WaitResponse is acted on; once a frame has started, TimerSerialTimeout
                ' handles stalls instead.
                If mRetrySend < RETRY_SEND Then
                    Dim data() As Byte
                    ReDim data(0)
                    data(0) = NACK
                    mRetrySend += 1
                    TimerSerialResponse.Start()
                    mCmdPhase = CmdPhase.WaitResponse
                    WriteData(data)
                Else
                    Dim timeout As ReceiveTimeoutException = New ReceiveTimeoutException
                    SendCompletionMethod(Nothing, timeout, False)
                End If
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Reverses the two bytes on little-endian hosts and returns the value unchanged on big-endian
    ''' ones. Example: 0x1234 comes back as 0x3412.
    ''' </summary>
    Public Shared Function NetworkToHostOrder(ByVal network As UShort) As UShort
        If BitConverter.IsLittleEndian Then
            Dim temp() As Byte = BitConverter.GetBytes(network)
            Dim ans(temp.Length - 1) As Byte
            For i As Integer = 0 To temp.Length - 1
                ans(i) = temp(temp.Length - i - 1)
            Next
            Return BitConverter.ToUInt16(ans, 0)
        Else
            Return network
        End If
    End Function
    ''' <summary>
    ''' Same byte swap as NetworkToHostOrder; applying either twice returns the original value.
    ''' </summary>
    Public Shared Function HostToNetworkOrder(ByVal host As UShort) As UShort
        If BitConverter.IsLittleEndian Then
            Dim temp() As Byte = BitConverter.GetBytes(host)
            Dim ans(temp.Length - 1) As Byte
            For i As Integer = 0 To temp.Length - 1
                ans(i) = temp(temp.Length - i - 1)
            Next
            Return BitConverter.ToUInt16(ans, 0)
        Else
            Return host
        End If
    End Function
    ''' <summary>
    ''' 32-bit form: all four bytes are reversed, so 0x11223344 becomes 0x44332211 on little-endian
    ''' hosts.
    ''' </summary>
    Public Shared Function NetworkToHostOrder(ByVal network As UInteger) As UInteger
        If BitConverter.IsLittleEndian Then
            Dim temp() As Byte = BitConverter.GetBytes(network)
            Dim ans(temp.Length - 1) As Byte
            For i As Integer = 0 To temp.Length - 1
                ans(i) = temp(temp.Length - i - 1)
            Next
            Return BitConverter.ToUInt32(ans, 0)
        Else
            Return network
        End If
    End Function
    Public Shared Function HostToNetworkOrder(ByVal host As UInteger) As UInteger
        If BitConverter.IsLittleEndian Then
            Dim temp() As Byte = BitConverter.GetBytes(host)
            Dim ans(temp.Length - 1) As Byte
            For i As Integer = 0 To temp.Length - 1
                ans(i) = temp(temp.Length - i - 1)
            Next
            Return BitConverter.ToUInt32(ans, 0)
        Else
            Return host
        End If
    End Function
    ''' <summary>
    ''' Port error types are matched but no branch acts on them. Errors show up only through failed
    ''' reads or writes and the timers that follow.
    ''' </summary>
    Private Sub Serial_ErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles Serial.ErrorReceived
        Select Case e.EventType()
            Case SerialError.Frame
            Case SerialError.Overrun
            Case SerialError.RXOver
            Case SerialError.RXParity
            Case SerialError.TXFull
        End Select
    End Sub
End Class
