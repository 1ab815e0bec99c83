''' <summary>
''' Holds a fixed display name for an enum field; GetName ignores the culture and returns that name
''' unless a subclass overrides it.
''' </summary>
Public Class EnumDisplayNameAttribute
    Inherits System.Attribute
    Private mName As String
    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property
    Public Overridable Function GetName(ByVal culture As System.Globalization.CultureInfo) As String
        Return mName
    End Function

    Sub New(ByVal name As String)
        mName = name
    End Sub
End Class
