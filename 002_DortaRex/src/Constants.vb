' Holds shared sizes, limits, character sets and start values for the card and communication code,
' visible across the whole assembly.
Imports System

Friend Module Constants

  ''' <summary>
  ''' ReadOnly fixes only the array references; the elements of these arrays can still be changed.
  ''' </summary>
  Public ReadOnly InitCertificateKey1 As Byte()
  Public ReadOnly InitCertificateKey2 As Byte()
  Public ReadOnly InitCertificateKey3 As Byte()
  Public ReadOnly InitCertificateIv As Byte()
  Public ReadOnly InitControlKey As Byte()
  Public ReadOnly InitControlIv As Byte()
  Public ReadOnly InitVendorKey1 As Byte()
  Public ReadOnly InitVendorKey2 As Byte()
  Public ReadOnly InitVendorKey3 As Byte()
  Public ReadOnly InitVendorIv As Byte()
  Public ReadOnly InitCertificateReqKey As Byte()
  Public ReadOnly InitCertificateAuthKey As Byte()
  ''' <summary>
  ''' Matches the sixteen byte fields of Cardid. ToByteArray and the byte-array constructor size and
  ''' check their arrays against it.
  ''' </summary>
  Public Const constBytesOfCardid As Integer = 16
  ''' <summary>
  ''' LoadCsv rejects a file whose header count is larger than this value.
  ''' </summary>
  Public Const constUserIdListSize As Integer = 1000
  ''' <summary>
  ''' These are plain Public fields rather than constants, so any code in the assembly can reassign
  ''' them.
  ''' </summary>
  Public constDateBase As DateTime = New DateTime(2000, 1, 1, 0, 0, 0)
  Public constDateLimit As DateTime = New DateTime(2099, 12, 31, 23, 59, 59)
  Public Const constBytesOfSerialNumber As Integer = 16
  Public Const constBytesOfCryptKey As Integer = 8
  Public Const constBytesOfCryptIv As Integer = 8
  Public Const constBytesOfCtrlCardId As Integer = 8

  ''' <summary>
  ''' 通信ライブラリ側で使用する固定キーの数
  ''' </summary>
  Public Const constBytesOfCertificateCode As Integer = &H18
  Public Const constSystemCodeCount As Integer = 64

  Public Const constUserIdSettings As Integer = 8
  Public Const constWaitSerialWrite As Integer = 5
  ''' <summary>
  ''' Contains 62 characters: the ten digits, then the lowercase letters, then the uppercase
  ''' letters.
  ''' </summary>
  Public Const constPasswordChars As String = "1234567890abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
  ''' <summary>
  ''' パスワードの最大長さ
  ''' </summary>
  Public Const constPasswordMaxLength As Integer = 128
  ''' <summary>
  ''' パスワードの最小長さ
  ''' </summary>
  Public Const constPasswordMinLength As Integer = 6
  Public Const constSerialNumberChars As String = "1234567890abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"

End Module
