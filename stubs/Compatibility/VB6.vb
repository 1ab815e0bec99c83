' Stands in for Microsoft.VisualBasic.Compatibility (VB6.Format, ListBoxItem, GetItemData, FixedLengthString, CopyArray), which Mono lacks.
Imports System.Globalization
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ''' <summary>VB6 Format for numbers ("00") and dates (yyyy, mm, dd, hh, nn, ss; mm after h is minutes); "" gives the general form.</summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If Expression Is Nothing OrElse IsDBNull(Expression) Then Return ""
            If Style = "" Then Return CStr(Expression)
            If Not TypeOf Expression Is Date AndAlso IsNumeric(Expression) AndAlso Style.IndexOfAny("ymdhnsYMDHNS".ToCharArray()) < 0 Then
                Return CDbl(Expression).ToString(Style, CultureInfo.InvariantCulture)
            End If
            If Not TypeOf Expression Is Date AndAlso Not IsDate(Expression) Then Return CStr(Expression)
            Dim sb As New System.Text.StringBuilder, s = Style.ToLowerInvariant(), i = 0, afterHour = False
            While i < s.Length
                Dim c = s(i), n = 1
                While i + n < s.Length AndAlso s(i + n) = c : n += 1 : End While
                Select Case c
                    Case "y"c : sb.Append(If(n >= 4, "yyyy", "yy"))
                    Case "m"c : sb.Append(If(afterHour, "mm", "MM").Substring(0, Math.Min(n, 2)))
                    Case "d"c : sb.Append("dd".Substring(0, Math.Min(n, 2)))
                    Case "h"c : sb.Append("HH".Substring(0, Math.Min(n, 2)))
                    Case "n"c : sb.Append("mm".Substring(0, Math.Min(n, 2)))
                    Case "s"c : sb.Append("ss".Substring(0, Math.Min(n, 2)))
                    Case Else : For k = 1 To n : sb.Append("\"c).Append(c) : Next
                End Select
                If Char.IsLetter(c) Then afterHour = (c = "h"c)
                i += n
            End While
            Return CDate(Expression).ToString(sb.ToString(), CultureInfo.InvariantCulture)
        End Function

        Public Function GetItemData(ByVal LB As ComboBox, ByVal Index As Integer) As Integer
            Return DirectCast(LB.Items(Index), ListBoxItem).ItemData
        End Function

        Public Function CopyArray(ByVal SourceArray As Array) As Array
            Return If(SourceArray Is Nothing, Nothing, DirectCast(SourceArray.Clone(), Array))
        End Function

    End Module

    ''' <summary>A list item with a text and a number, as VB6 list boxes kept them.</summary>
    Public Class ListBoxItem
        Public ItemString As String
        Public ItemData As Integer

        Public Sub New(ByVal ItemString As String, ByVal ItemData As Integer)
            Me.ItemString = ItemString
            Me.ItemData = ItemData
        End Sub

        Public Overrides Function ToString() As String
            Return ItemString
        End Function
    End Class

    ''' <summary>A string that always keeps its length: null characters at first, space-padded or cut when set.</summary>
    Public Class FixedLengthString
        Private m As String

        Public Sub New(ByVal MaxChars As Integer)
            m = New String(ChrW(0), MaxChars)
        End Sub

        Public Property Value As String
            Get
                Return m
            End Get
            Set(ByVal v As String)
                m = Left(v & Space(m.Length), m.Length)
            End Set
        End Property
    End Class

End Namespace
