Imports System.Security.Cryptography

''' <summary>
''' A DES key is held as one 64-bit integer, and these members convert it to and from bytes and a
''' colon-separated hex string.
''' </summary>
Public Structure CryptKey

    ''' <summary>DES鍵サイズ</summary>
    Public Const KeySize As Integer = 8

    ''' <summary>DES鍵の値</summary>
    Private mKey As ULong

    Public Sub New(ByVal value As ULong)
        mKey = value
  End Sub

    ''' <summary>
    ''' Reads the first 8 bytes of key, which must be at least 8 long or BitConverter throws.
    ''' </summary>
    Public Sub New(ByVal key() As Byte)
        _New(key)
    End Sub

    Public Sub New(ByVal key() As Byte, ByVal startIndex As Integer)
        _New(key, startIndex)
    End Sub

    Public Sub New(ByVal g As String)
        _New(g)
    End Sub

    Public Overloads Function Equals(ByVal other As CryptKey) As Boolean
        Return mKey = other.mKey
    End Function


    Public Overloads Shared Operator =(ByVal obj1 As CryptKey, ByVal obj2 As CryptKey) As Boolean
        Return obj1.Equals(obj2)
    End Operator
    Public Overloads Shared Operator <>(ByVal obj1 As CryptKey, ByVal obj2 As CryptKey) As Boolean
        Return Not obj1.Equals(obj2)
    End Operator

    ''' <summary>
    ''' Returns 8 bytes in the machine's byte order, the same order the byte-array constructors
    ''' read, so the two round-trip.
    ''' </summary>
    Public Function ToByteArray() As Byte()
        Return BitConverter.GetBytes(mKey)
    End Function

    ''' <summary>
    ''' Prints the bytes in ToByteArray order, so the text can be fed back to New(String) to get an
    ''' equal key.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim Bytes() As Byte
        Bytes = BitConverter.GetBytes(mKey)
        Return String.Format( _
            "{0:X2}:{1:X2}:{2:X2}:{3:X2}:{4:X2}:{5:X2}:{6:X2}:{7:X2}", _
            Bytes(0), Bytes(1), Bytes(2), Bytes(3), _
            Bytes(4), Bytes(5), Bytes(6), Bytes(7))

    End Function

    Private Sub _New(ByVal key() As Byte, ByVal startIndex As Integer)
        mKey = BitConverter.ToUInt64(key, startIndex)
    End Sub

    Private Sub _New(ByVal key() As Byte)
        mKey = BitConverter.ToUInt64(key, 0)
    End Sub

    ''' <summary>
    ''' Each of the first 8 colon-separated parts is parsed as hex, while unparseable or missing
    ''' parts become 0 and extra parts are ignored; for example "01:AB:zz" gives bytes 01, AB, 00,
    ''' 00, 00, 00, 00, 00.
    ''' </summary>
    Private Sub _New(ByVal s As String)
        Dim g() As String = s.Split(":"c) '":"で分割する
        Dim b(0 To 7) As Byte

        '各部分を数値に変換する
        For h As Integer = 0 To 7
            If h < g.Length Then
                Try
                    b(h) = Convert.ToByte(g(h), 16)
                Catch ex As Exception
                    b(h) = &H0 '変換できない部分は0とする
                End Try
            Else
                b(h) = &H0 '足りない部分は0とする
            End If
        Next
        '結果を返す
        _New(b)
    End Sub

    ''' <summary>
    ''' Writes the 8 key bytes into array starting at index, which needs room for index + 8 or
    ''' CopyTo throws.
    ''' </summary>
    Public Sub GetBytes(ByVal array() As Byte, ByVal index As Integer)
        Dim buf() As Byte

        buf = ToByteArray()
        buf.CopyTo(array, index)

    End Sub

    ''' <summary>
    ''' Builds a key from 8 bytes of the cryptographic random number generator.
    ''' </summary>
    Public Shared Function NewKey() As CryptKey
        Dim buf() As Byte
        Dim gen As RNGCryptoServiceProvider

        ReDim buf(7)

        gen = New RNGCryptoServiceProvider
        gen.GetBytes(buf)

        NewKey = New CryptKey(buf)
    End Function

End Structure
