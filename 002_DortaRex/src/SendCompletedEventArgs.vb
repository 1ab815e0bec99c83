Imports System.ComponentModel

''' <summary>
''' SecPort.SendAsync の完了通知
''' </summary>
Public Class SendCompletedEventArgs
    Inherits AsyncCompletedEventArgs

    Private mCommand As SecCommand
    Private mResponse As SecResponse

    ''' <summary>
    ''' Takes the command and response of a completed send, and passes the error, cancel flag and
    ''' user state unchanged to AsyncCompletedEventArgs.
    ''' </summary>
    Public Sub New(ByVal command As SecCommand, ByVal response As SecResponse, ByVal e As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(e, cancelled, userState)
        mCommand = command
        mResponse = response
    End Sub

    Public ReadOnly Property Command() As SecCommand
        Get
            Return mCommand
        End Get
    End Property

    ''' <summary>
    ''' This getter does not call RaiseExceptionIfNecessary, so it returns the stored value even
    ''' when Error or Cancelled is set.
    ''' </summary>
    Public ReadOnly Property Response() As SecResponse
        Get
            Return mResponse
        End Get
    End Property

End Class
