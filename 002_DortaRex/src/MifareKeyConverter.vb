Imports System.ComponentModel

''' <summary>
''' MifareKey と "XX:XX:XX:XX:XX:XX" 形式の文字列を相互に変換します。
''' </summary>
Public Class MifareKeyConverter
    Inherits TypeConverter

    ''' <summary>
    ''' Lets a designer or property grid show and edit a MifareKey as text. The two Can methods
    ''' advertise String in both directions, ConvertFrom builds a MifareKey from a string, and
    ''' ConvertTo turns a MifareKey back into a string. Every other source or destination type is
    ''' passed to TypeConverter, which rejects conversions it does not support.
    ''' </summary>
    Public Overloads Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        If sourceType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        If destinationType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        If TypeOf value Is String Then
            ' MifareKey's String constructor does the parsing, so its rules decide what happens to
            ' badly formed text.
            Return New MifareKey(CStr(value))
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If TypeOf value Is MifareKey AndAlso destinationType Is GetType(String) Then
            ' CStr uses the String conversion that MifareKey defines, so the text form is the one
            ' that type produces.
            Return CStr(CType(value, MifareKey))
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class
