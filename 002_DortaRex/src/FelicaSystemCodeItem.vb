''' <summary>
''' Wraps a single 16-bit SystemCode value. The nested UShortHexConverter, attached through
''' TypeConverterAttribute, makes TypeDescriptor-based editors display the value as four uppercase
''' hex digits and parse typed text as base 16, with the same behaviour as FelicaCustomIdItem's
''' converter.
''' </summary>
Public Class FelicaSystemCodeItem
    ''' <summary>
    ''' Converts between hex text and UInt16 in both directions, with other types handed to the base
    ''' TypeConverter.
    ''' </summary>
    Public Class UShortHexConverter
        Inherits System.ComponentModel.TypeConverter
        Public Overloads Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
            If sourceType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function
        Public Overloads Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            ' Only non-null strings are parsed here, so "8000" gives 32768 and "0x000A" gives 10;
            ' other inputs go to the base converter.
            If (Not value Is Nothing) AndAlso (value.GetType Is GetType(String)) Then
                Try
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
            ' Formats with X4, so 10 shows as "000A"; values that are not UInt16 use the base
            ' converter.
            If (Not (value Is Nothing)) AndAlso (destinationType Is GetType(String)) AndAlso (value.GetType Is GetType(UInt16)) Then
                Return CType(value, UInt16).ToString("X4")
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class
    Private mSystemCode As UInt16

    ''' <summary>
    ''' Binds the hex converter so that editors use it for this property in place of decimal
    ''' display.
    ''' </summary>
    <ComponentModel.TypeConverter(GetType(FelicaSystemCodeItem.UShortHexConverter))> _
    Property SystemCode() As UInt16
        Get
            Return mSystemCode
        End Get
        Set(ByVal value As UInt16)
            mSystemCode = value
        End Set
    End Property

End Class
