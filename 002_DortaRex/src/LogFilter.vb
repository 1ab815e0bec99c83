' Holds log filter settings: five on/off flags for the system, card, key, door and other
' categories, plus a date kept between Constants.constDateBase and Constants.constDateLimit.
' SetAll and ClearAll set all five flags at once. Nothing in this class applies the filter to any
' items.
Option Explicit On
Option Strict On

Public Class LogFilter
    Private mSystem As Boolean
    Private mCard As Boolean
    Private mKey As Boolean
    Private mDoor As Boolean
    Private mOther As Boolean
    ''' <summary>
    ''' Starts at the lower bound, so the date is in range before any assignment.
    ''' </summary>
    Private mDate As Date = Constants.constDateBase

    Public Property [Date]() As Date
        Get
            Return mDate
        End Get
        Set(ByVal Value As Date)
            ' Both bounds are inclusive. An out-of-range value throws, and the previous date is
            ' kept.
            If Value < Constants.constDateBase OrElse Value > Constants.constDateLimit Then
                Throw New ArgumentOutOfRangeException()
            Else
                mDate = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets all five flags through their properties, so any check later added to a setter applies
    ''' here too.
    ''' </summary>
    Public Sub SetAll()
        [System] = True
        Card = True
        Key = True
        Door = True
        Other = True
    End Sub
    Public Sub ClearAll()
        [System] = False
        Card = False
        Key = False
        Door = False
        Other = False
    End Sub

    Public Property [System]() As Boolean
        Get
            Return mSystem
        End Get
        Set(ByVal Value As Boolean)
            mSystem = Value
        End Set
    End Property
    Public Property Card() As Boolean
        Get
            Return mCard
        End Get
        Set(ByVal Value As Boolean)
            mCard = Value
        End Set
    End Property
    Public Property Key() As Boolean
        Get
            Return mKey
        End Get
        Set(ByVal Value As Boolean)
            mKey = Value
        End Set
    End Property
    Public Property Door() As Boolean
        Get
            Return mDoor
        End Get
        Set(ByVal Value As Boolean)
            mDoor = Value
        End Set
    End Property
    Public Property Other() As Boolean
        Get
            Return mOther
        End Get
        Set(ByVal Value As Boolean)
            mOther = Value
        End Set
    End Property
End Class
