''' <summary>
''' Holds one item record: a 16-bit Service and byte-sized Block, Offset and Count, which
''' FelicaCustomId sums and writes to its CSV and XML files. The nested UShortConverter is attached
''' to Service, so TypeDescriptor-based editors such as property grids show and accept that value as
''' four-digit hex rather than decimal.
''' </summary>
Public Class FelicaCustomIdItem
    ''' <summary>
    ''' Converts between hex text and UInt16 in both directions; strings are always parsed as base
    ''' 16.
    ''' </summary>
    Public Class UShortConverter
        Inherits ComponentModel.TypeConverter

        Public Overloads Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
            If sourceType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function

        Public Overloads Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            If (Not (value Is Nothing)) AndAlso (value.GetType Is GetType(String)) Then
                Try
                    ' Accepts hex with or without a 0x prefix: "00FF" gives 255 and "0x0100" gives
                    ' 256.
                    Return Convert.ToUInt16(CType(value, String), 16)
                Catch ex As Exception
                    Throw New ArgumentOutOfRangeException
                End Try
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        Public Overloads Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
            If destinationType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            If (Not (value Is Nothing)) AndAlso (destinationType Is GetType(String)) AndAlso (value.GetType Is GetType(UInt16)) Then
                ' Always four uppercase digits, so 255 becomes "00FF"; values of any other type go
                ' to the base converter.
                Return CType(value, UInt16).ToString("X4")
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class

    Private mService As UInt16
    Private mBlock As Byte
    Private mOffset As Byte
    Private mCount As Byte

    ''' <summary>
    ''' Binds the hex converter so that editors display and parse Service through it instead of the
    ''' default decimal handling.
    ''' </summary>
    <ComponentModel.TypeConverter(GetType(FelicaCustomIdItem.UShortConverter))> _
    Public Property Service() As UInt16
        Get
            Return mService
        End Get
        Set(ByVal value As UInt16)
            mService = value
        End Set
    End Property
    Public Property Block() As Byte
        Get
            Return mBlock
        End Get
        Set(ByVal value As Byte)
            mBlock = value
        End Set
    End Property
    Public Property Offset() As Byte
        Get
            Return mOffset
        End Get
        Set(ByVal value As Byte)
            mOffset = value
        End Set
    End Property
    Public Property Count() As Byte
        Get
            Return mCount
        End Get
        Set(ByVal value As Byte)
            mCount = value
        End Set
    End Property
End Class
