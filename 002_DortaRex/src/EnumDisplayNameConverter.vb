' Converts enum values to and from the display names set by EnumDisplayNameAttribute on their
' fields, for any consumer that uses this TypeConverter. GetDisplayName reads the attribute off a
' field and asks it for a culture-specific name. ConvertFrom matches an incoming string against
' those names, and ConvertTo builds the text for a value, joining several names with ", " when the
' enum carries FlagsAttribute. When no display name applies, both directions fall back to the base
' EnumConverter, so conversion still works through member names. GetStandardValuesExclusive marks
' the standard values list as exclusive.
Imports System.Reflection

Public Class EnumDisplayNameConverter
    Inherits System.ComponentModel.EnumConverter

    ''' <summary>
    ''' Returns Nothing when the field has no EnumDisplayNameAttribute, and each caller treats that
    ''' as "use the member name or the base converter".
    ''' </summary>
    Private Function GetDisplayName(ByVal field As System.Reflection.FieldInfo, ByVal culture As System.Globalization.CultureInfo) As String
        Dim attType As Type = GetType(EnumDisplayNameAttribute)
        Dim att As EnumDisplayNameAttribute = CType(System.Attribute.GetCustomAttribute(field, attType), EnumDisplayNameAttribute)
        If att Is Nothing Then
            Return Nothing
        End If
        Return att.GetName(culture)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        If value.GetType Is GetType(String) Then
            Dim enumVal As String = CType(value, String)
            ' The first field whose display name equals the string exactly (case-sensitive) is
            ' returned through GetValue(Nothing); a string that matches no display name goes on to
            ' the base converter, which parses member names.
            For Each field As FieldInfo In EnumType.GetFields
                Dim fieldDisplayName As String = GetDisplayName(field, culture)
                If fieldDisplayName = enumVal Then
                    Return field.GetValue(Nothing)
                End If
            Next
        End If
        ' Reached for every non-string value and for any string that matched no display name.
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        ' Only string output is customised; any other destination type goes straight to the base
        ' converter.
        If destinationType Is GetType(String) Then
            Dim flagsAttr As Attribute = Attribute.GetCustomAttribute(EnumType, GetType(FlagsAttribute))
            Dim isFirstItem As Boolean = True
            Dim retVal As String = String.Empty

            Dim innerVal As String = String.Empty

            ' For a flags enum the text lists each defined member contained in the value; for a
            ' plain enum it is the single member's display name.
            If Not flagsAttr Is Nothing Then '### Flagsの場合
                Dim fields As Array = [Enum].GetValues(EnumType)
                ' Zero is handled apart because the loop below skips zero-valued members; with
                ' None=0 defined, the value 0 gives "None", and with no zero member it gives
                ' nothing here.
                If CULng(value) = 0 Then
                    innerVal = System.[Enum].GetName(EnumType, value)
                    If Not innerVal Is Nothing Then
                        Dim field As FieldInfo = EnumType.GetField(innerVal)
                        Dim fieldDisplayName As String = GetDisplayName(field, culture)
                        ' A member without the attribute still shows up under its own member name
                        ' rather than being dropped from the list.
                        If String.IsNullOrEmpty(fieldDisplayName) Then
                            fieldDisplayName = innerVal
                        End If
                        If isFirstItem Then
                            isFirstItem = False
                        Else
                            retVal += ", "
                        End If
                        retVal += fieldDisplayName
                    End If
                End If
                For i As Integer = 0 To fields.Length - 1
                    ' Lists every nonzero defined value whose bits are all set in value, including
                    ' composite members. Example: with A=1, B=2 and AB=3, the value 3 gives "A, B, AB"
                    ' and the value 1 gives "A".
                    If CULng(fields.GetValue(i)) <> 0UL AndAlso (CULng(value) And CULng(fields.GetValue(i))) = CULng(fields.GetValue(i)) Then
                        innerVal = System.[Enum].GetName(EnumType, fields.GetValue(i))
                        If Not innerVal Is Nothing Then
                            Dim field As FieldInfo = EnumType.GetField(innerVal)
                            Dim fieldDisplayName As String = GetDisplayName(field, culture)
                            If String.IsNullOrEmpty(fieldDisplayName) Then
                                fieldDisplayName = innerVal
                            End If
                            If isFirstItem Then
                                isFirstItem = False
                            Else
                                retVal += ", "
                            End If
                            retVal += fieldDisplayName
                        End If
                    End If
                Next
                ' An empty result, such as 4 when only A=1 and B=2 are defined, or 0 with no zero
                ' member, falls through to the base converter.
                If Not String.IsNullOrEmpty(retVal) Then
                    Return retVal
                End If
            Else
                ' Only an exactly defined value that has a display name is rendered here;
                ' undefined values and members without the attribute go to the base converter.
                innerVal = System.[Enum].GetName(EnumType, value)
                If Not innerVal Is Nothing Then
                    Dim field As FieldInfo = EnumType.GetField(innerVal)
                    retVal = GetDisplayName(field, culture)
                    If Not retVal Is Nothing Then
                        Return retVal
                    End If
                End If
            End If
        End If

        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    ''' <summary>
    ''' True tells consumers that the value must be one of the standard values rather than free
    ''' text.
    ''' </summary>
    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The type passed here becomes EnumType, which every field lookup above reflects over.
    ''' </summary>
    Sub New(ByVal type As System.Type)
        MyBase.New(type)
    End Sub
End Class
