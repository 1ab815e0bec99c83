''' <summary>
''' Keeps a list of FelicaSystemCodeItem entries together with a CtrlParam and a last-update time,
''' all reachable through properties. The constructor fills the list with 64 entries.
''' </summary>
Public Class FelicaSystemCode
    Public Class FelicaSystemCodeItemCollection
        Inherits PropSortBindingList(Of FelicaSystemCodeItem)
    End Class
    Private mItems As New FelicaSystemCodeItemCollection
    Private mLastUpdate As DateTime
    Private mCtrlParam As New CtrlParam
    ReadOnly Property CtrlParam() As CtrlParam
        Get
            Return mCtrlParam
        End Get
    End Property
    Property LastUpdate() As DateTime
        Get
            Return mLastUpdate
        End Get
        Set(ByVal value As DateTime)
            mLastUpdate = value
        End Set
    End Property
    ReadOnly Property Items() As FelicaSystemCodeItemCollection
        Get
            Return mItems
        End Get
    End Property
    ''' <summary>
    ''' Creates 64 entries up front, so the list starts at that size before any caller touches
    ''' Items.
    ''' </summary>
    Sub New()
        For i As Integer = 0 To 63
            mItems.AddNew()
        Next
    End Sub
End Class
