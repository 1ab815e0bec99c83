Partial Public Class SecCommandBuilder

    ''' <summary>
    ''' Marker for every command structure; the I*Command interfaces inherit it.
    ''' </summary>
    Public Interface ICommand
    End Interface

    ''' <summary>
    ''' Error code of a reply (SecResponse.IResponse.Error).
    ''' </summary>
    Public Enum CommandError As UShort
        Success = 0
    End Enum

End Class
