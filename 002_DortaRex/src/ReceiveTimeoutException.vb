' Timeout exception for receive timeouts, with a fixed Japanese default message and overloads
' passing a message and inner exception to TimeoutException.
Option Strict On
Option Explicit On

''' <summary>
''' 受信タイムアウトを示す例外です。
''' </summary>
Public Class ReceiveTimeoutException
    Inherits TimeoutException

    Public Sub New()
        MyBase.New("受信タイムアウト")
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
        MyBase.New(message, innerException)
    End Sub


End Class
