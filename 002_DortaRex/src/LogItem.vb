' Represents one log entry: when it happened, its number, card type, key status and card ID, and
' for system logs four charge readings and a card read voltage. Log fills these from CSV or XML
' and writes them back out. BytesToHexConverter converts between a byte array and a string of hex
' digits, two per byte. Clone makes a field-by-field copy.
Option Explicit On
Option Strict On

Imports System.ComponentModel

Public Class LogItem
    ''' <summary>
    ''' Defaults to Constants.constDateBase, so an item created with New starts at that constant and
    ''' not at DateTime.MinValue.
    ''' </summary>
    Private mDateTime As DateTime = Constants.constDateBase
    Private mNumber As LogNumber
    Private mCardType As LogCardType
    Private mKeyStatus As KeyStatus
    Private mCardid As Cardid

    ''' <summary>
    ''' Converts a byte array to and from uppercase hex text, two digits per byte, with no
    ''' separators or prefix.
    ''' </summary>
    Public Class BytesToHexConverter
        Inherits TypeConverter
        Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            If sourceType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function
        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            If (value IsNot Nothing) AndAlso (value.GetType Is GetType(String)) Then
                Try
                    Dim id As String = CStr(value)
                    ' The byte count is CInt(length / 2), which rounds halves to even. "A1B2C"
                    ' (length 5) gives 2 bytes and drops the trailing C. "A1B" (length 3) also
                    ' gives 2 bytes, the second parsed from the single digit B as 0x0B. An empty
                    ' string gives an empty array.
                    Dim result(CInt(id.Length / 2) - 1) As Byte
                    For i As Integer = 0 To CInt(id.Length / 2) - 1
                        Try
                            ' A pair that is not valid hex becomes 0 instead of failing the whole
                            ' conversion.
                            result(i) = Convert.ToByte(Mid(id, i * 2 + 1, 2), 16)
                        Catch ex As Exception
                            result(i) = 0
                        End Try
                    Next
                    Return result
                Catch ex As Exception
                    ' Any other failure is reported as ArgumentOutOfRangeException, without the
                    ' original cause.
                    Throw New ArgumentOutOfRangeException()
                End Try
            Else
                Return MyBase.ConvertFrom(context, culture, value)
            End If
        End Function
        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            ' Only byte arrays are handled here; any other value goes to the base converter.
            If (value IsNot Nothing) AndAlso (value.GetType Is GetType(Byte())) Then
                Dim bytes() As Byte = DirectCast(value, Byte())
                Dim tmp As String = String.Empty
                For i As Integer = 0 To bytes.Length - 1
                    tmp = tmp & bytes(i).ToString("X2")
                Next
                Return tmp
            Else
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End If
        End Function
    End Class


    ''' <summary>
    ''' Copies every backing field, including the charge and voltage fields declared further down. A
    ''' new field must be added here as well, or clones will not carry it.
    ''' </summary>
    Public Function Clone() As LogItem
        Dim ret As New LogItem
        ret.mDateTime = Me.mDateTime
        ret.mNumber = Me.mNumber
        ret.mCardType = Me.mCardType
        ret.mKeyStatus = Me.mKeyStatus
        ret.mCardid = Me.mCardid
        ret.mOpenChargeTime = Me.mOpenChargeTime
        ret.mCloseChargeTime = Me.mCloseChargeTime
        ret.mOpenChargeVolt = Me.mOpenChargeVolt
        ret.mCloseChargeVolt = Me.mCloseChargeVolt
        ret.mCardReadVoltage = Me.mCardReadVoltage
        Return ret
    End Function

    <TypeConverter(GetType(DortaRex.CardidConverter))> _
    Public Property Cardid() As Cardid
        Get
            Return mCardid
        End Get
        Set(ByVal Value As Cardid)
            mCardid = Value
        End Set
    End Property
    Public Property [DateTime]() As DateTime
        Get
            Return mDateTime
        End Get
        Set(ByVal Value As DateTime)
            mDateTime = Value
        End Set
    End Property
    Public Property Number() As LogNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As LogNumber)
            mNumber = Value
        End Set
    End Property
    Public Property CardType() As LogCardType
        Get
            Return mCardType
        End Get
        Set(ByVal Value As LogCardType)
            mCardType = Value
        End Set
    End Property
    Public Property KeyStatus() As KeyStatus
        Get
            Return mKeyStatus
        End Get
        Set(ByVal Value As KeyStatus)
            mKeyStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' The loaders set these five readings only for system logs. In user logs they stay 0.
    ''' </summary>
    Private mOpenChargeTime As UInt16
    Public Property OpenChargeTime() As UInt16
        Get
            Return mOpenChargeTime
        End Get
        Set(ByVal value As UInt16)
            mOpenChargeTime = value
        End Set
    End Property
    Private mCloseChargeTime As UInt16
    Public Property CloseChargeTime() As UInt16
        Get
            Return mCloseChargeTime
        End Get
        Set(ByVal value As UInt16)
            mCloseChargeTime = value
        End Set
    End Property
    Private mOpenChargeVolt As UInt16
    Public Property OpenChargeVolt() As UInt16
        Get
            Return mOpenChargeVolt
        End Get
        Set(ByVal value As UInt16)
            mOpenChargeVolt = value
        End Set
    End Property
    Private mCloseChargeVolt As UInt16
    Public Property CloseChargeVolt() As UInt16
        Get
            Return mCloseChargeVolt
        End Get
        Set(ByVal value As UInt16)
            mCloseChargeVolt = value
        End Set
    End Property
    Private mCardReadVoltage As UInt16
    Public Property CardReadVoltage() As UInt16
        Get
            Return mCardReadVoltage
        End Get
        Set(ByVal value As UInt16)
            mCardReadVoltage = value
        End Set
    End Property


    Public Sub New()
    End Sub
End Class
