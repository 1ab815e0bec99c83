' Holds one command to send: its bytes, a type identifier, a response timeout, a retry interval
' and an eight-byte session key and IV. Every byte array goes in and out as a copy, so callers and
' clones never share buffers with an instance. The timing values are plain integers defaulting to
' 500 and 2000 milliseconds.
Option Strict On
Option Explicit On

''' <summary>
''' コマンドのあれこれ
''' </summary>
Public Class SecCommand
    '送信コマンド
    Private mCommand() As Byte
    'コマンド識別子
    Private mCommandType As CommandType
    '受信タイムアウトするまでの応答時間(ms)
    Private mTimeout As Integer = 500
    'リトライ再送間隔(ms)
    Private mRetryInterval As Integer = 2000
    'セッションキー
    Private mSessionKey(7) As Byte
    'セッションIV
    Private mSessionIv(7) As Byte

    'セッションキー
    Public Property SessionKey As Byte()
        Get
            ' Returns a copy, so changes to the returned array leave the stored key unchanged.
            Return CType(mSessionKey.Clone, Byte())
        End Get
        Set(value As Byte())
            If value Is Nothing Then
                Throw New ArgumentNullException()
            ElseIf value.Length < mSessionKey.Length Then
                Throw New ArgumentException()
            Else
                ' Only the first eight bytes are copied into the existing buffer; a longer array
                ' is accepted with its extra bytes ignored, while a shorter one is rejected.
                System.Array.Copy(value, mSessionKey, mSessionKey.Length)
            End If
        End Set
    End Property

    'セッションIv
    Public Property SessionIv As Byte()
        Get
            Return CType(mSessionIv.Clone, Byte())
        End Get
        Set(value As Byte())
            If value Is Nothing Then
                Throw New ArgumentNullException()
            ElseIf value.Length < mSessionIv.Length Then
                Throw New ArgumentException()
            Else
                System.Array.Copy(value, mSessionIv, mSessionIv.Length)
            End If
        End Set
    End Property

    'タイムアウト
    Public Property Timeout As Integer
        Get
            Return mTimeout
        End Get
        Set(value As Integer)
            mTimeout = value
        End Set
    End Property

    'リトライ間隔
    Public Property RetryInterval As Integer
        Get
            Return mRetryInterval
        End Get
        Set(value As Integer)
            mRetryInterval = value
        End Set
    End Property

    ''' <summary>
    ''' オブジェクトの複製
    ''' </summary>
    Public Function Clone() As SecCommand
        ' Command, key and IV are copied through their properties, so the clone gets its own
        ' arrays instead of sharing this instance's buffers.
        Dim result As New SecCommand
        result.Command = Command
        result.SessionKey = SessionKey
        result.SessionIv = SessionIv
        result.mCommandType = mCommandType
        result.mTimeout = mTimeout
        result.mRetryInterval = mRetryInterval
        Return result
    End Function

    ''' <summary>
    ''' コマンド識別子
    ''' </summary>
    Public Property CommandType As CommandType
        Get
            Return mCommandType
        End Get
        Set(value As CommandType)
            mCommandType = value
        End Set
    End Property

    ''' <summary>
    ''' 送信コマンド
    ''' </summary>
    Public Property Command As Byte()
        Get
            ' Nothing means no command has been set; otherwise the caller gets a copy of the
            ' stored bytes.
            If mCommand Is Nothing Then
                Return Nothing
            End If
            Return CType(mCommand.Clone, Byte())
        End Get
        Set(value As Byte())
            If value Is Nothing Then
                mCommand = Nothing
            Else
                mCommand = CType(value.Clone, Byte())
            End If
        End Set
    End Property

    ''' <summary>
    ''' オブジェクトの初期化
    ''' </summary>
    Public Sub New()
        mCommand = Nothing
        ' A default instance has no command bytes and the User command type.
        mCommandType = DortaRex.CommandType.User
    End Sub

    Public Sub New(ByVal CommandType As CommandType,
                   ByVal cmd As Byte())
        ' A Nothing command stays unset; any other array is copied through the Command setter.
        If cmd Is Nothing Then
            mCommand = Nothing
        Else
            Command = cmd
        End If
        mCommandType = CommandType
    End Sub

End Class
