Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Holds a password and three DES keys derived from it; the keys can be read publicly but are set
''' only through the Password setter.
''' </summary>
Public Class CertPassKey

    ''' <summary>DES用キー1</summary>
    Private mKey1 As CryptKey
    ''' <summary>DES用キー2</summary>
    Private mKey2 As CryptKey
    ''' <summary>DES用キー3</summary>
    Private mKey3 As CryptKey

    ''' <summary>パスワード</summary>
    Private mPassword As String

    ''' <summary>DES用キー１</summary>
    ''' <value>DES用キー１の値</value>
    ''' <returns>DES用キー１の値</returns>
    Private Property _Key1() As CryptKey
        Get
            Return mKey1
        End Get
        Set(ByVal Value As CryptKey)
            Dim i As Byte()
            i = Value.ToByteArray

            ' The key bytes are checked before storing, so mKey1 changes only when the value
            ' passes both the weak and semi-weak DES tests; otherwise the exception leaves the
            ' previous key in place.
            If DES.IsWeakKey(i) OrElse _
                DES.IsSemiWeakKey(i) Then
                Throw New CryptographicException
            End If

            mKey1 = Value
        End Set
    End Property

    ''' <summary>DES用キー１</summary>
    ''' <value>DES用キー１の値</value>
    ''' <returns>DES用キー１の値</returns>
    Public ReadOnly Property Key1() As CryptKey
        Get
            Return mKey1
        End Get
    End Property

    ''' <summary>DES用キー２</summary>
    ''' <value>DES用キー２の値</value>
    ''' <returns>DES用キー２の値</returns>
    Private Property _Key2() As CryptKey
        Get
            Return mKey2
        End Get
        Set(ByVal Value As CryptKey)
            Dim i As Byte()
            i = Value.ToByteArray

            ' Same guard as _Key1, applied to the second key.
            If DES.IsWeakKey(i) OrElse _
                DES.IsSemiWeakKey(i) Then
                Throw New CryptographicException
            End If

            mKey2 = Value
        End Set
    End Property

    ''' <summary>DES用キー２</summary>
    ''' <value>DES用キー２の値</value>
    ''' <returns>DES用キー２の値</returns>
    Public ReadOnly Property Key2() As CryptKey
        Get
            Return mKey2
        End Get
    End Property

    ''' <summary>DES用キー３</summary>
    ''' <value>DES用キー３の値</value>
    ''' <returns>DES用キー３の値</returns>
    Private Property _Key3() As CryptKey
        Get
            Return mKey3
        End Get
        Set(ByVal Value As CryptKey)
            Dim i As Byte()
            i = Value.ToByteArray

            ' Same guard as _Key1, applied to the third key.
            If DES.IsWeakKey(i) OrElse _
                DES.IsSemiWeakKey(i) Then
                Throw New CryptographicException
            End If

            mKey3 = Value
        End Set
    End Property

    ''' <summary>DES用キー３</summary>
    ''' <value>DES用キー３の値</value>
    ''' <returns>DES用キー３の値</returns>
    Public ReadOnly Property Key3() As CryptKey
        Get
            Return mKey3
        End Get
    End Property

    ''' <summary>パスワード</summary>
    ''' <value>パスワードの値</value>
    ''' <returns>パスワードの値</returns>
    Public Property Password() As String
        Get
            Return mPassword
        End Get
        Set(ByVal Value As String)
            mPassword = Value

            Dim AESKey As Byte()
            Dim DESKey1, DESKey2, DESKey3 As Byte()
            Dim SHA As SHA256

            SHA = SHA256.Create

            Dim passwordBytes() As Byte
            Dim enc As Encoding = Encoding.ASCII
            passwordBytes = enc.GetBytes(Value)

            ' SHA-256 turns the password's ASCII bytes of any length into a fixed 32-byte digest,
            ' which is the source of all three DES keys.
            AESKey = SHA.ComputeHash(passwordBytes)

            ReDim DESKey1(7), DESKey2(7), DESKey3(7)

            ' The digest is sliced into consecutive 8-byte blocks: bytes 0–7 become key 1, bytes
            ' 8–15 key 2 and bytes 16–23 key 3, while bytes 24–31 are not used.
            Array.Copy(AESKey, 0, DESKey1, 0, DESKey1.Length)
            Array.Copy(AESKey, 8, DESKey2, 0, DESKey2.Length)
            Array.Copy(AESKey, 16, DESKey3, 0, DESKey3.Length)

            ' This check runs before any key is assigned, so when it throws, none of the three
            ' keys is replaced.
            If DES.IsWeakKey(DESKey1) OrElse _
                DES.IsWeakKey(DESKey2) OrElse _
                DES.IsWeakKey(DESKey3) OrElse _
                DES.IsSemiWeakKey(DESKey1) OrElse _
                DES.IsWeakKey(DESKey2) OrElse _
                DES.IsSemiWeakKey(DESKey3) Then

                Throw New CryptographicException
            End If

            ' Each private setter repeats its own weak-key test on the bytes of the new CryptKey
            ' before storing it, so an exception can also come from here.
            _Key1 = New CryptKey(DESKey1)
            _Key2 = New CryptKey(DESKey2)
            _Key3 = New CryptKey(DESKey3)

        End Set
    End Property

    Public Sub New()
        ' Calling the Password setter in the constructor fills all three keys, so Key1 to Key3
        ' hold derived values from construction on.
        Password = String.Empty
    End Sub

End Class
