' Defines the 16-byte card identifier used throughout the card code, together with the command and
' card type codes. Cardid keeps its bytes in sixteen separate fields. Every constructor funnels
' into new_byte, new_str or new_cardid, and text output, byte arrays, equality and ordering all
' walk those fields from first to last. The text form is colon-separated hex: the widening CType
' produces it and new_str parses it back, which lets CardidConverter offer a Cardid for editing as
' a string. UserIdItem pairs a Cardid with an IdMode and an IdSize whose allowed values depend on
' the mode.
Imports System
Imports System.ComponentModel


''' <summary>
''' The three error values are the only ones at &amp;H80 or above; all other command values lie
''' below &amp;H80.
''' </summary>
Public Enum CommandType As Byte
  Certificate = &H0
  User = &H1
  Vendor = &H2
  ExitCommunication = &H7E
  KeepAlive = &H7F
  ErrCert = &H80
  ErrSeqNum = &H81
  ErrCommandType = &H82
End Enum

''' <summary>
''' カード種別
''' </summary>
Public Enum CardType As Byte
  None = 0
  Control = 1
  Felica = 2
  Mifare = 3
  Firmo1 = 5
  Firmo2 = 6
End Enum

''' <summary>
''' カードID
''' </summary>
Public Structure Cardid

  ''' <summary>
  ''' 空のCardid。
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function Empty() As Cardid
    ' Returns a fresh value on each call with all sixteen bytes set to zero, assigned through the
    ' implicit return variable Empty.
    Empty.mId1 = 0
    Empty.mId2 = 0
    Empty.mId3 = 0
    Empty.mId4 = 0
    Empty.mId5 = 0
    Empty.mId6 = 0
    Empty.mId7 = 0
    Empty.mId8 = 0
    Empty.mId9 = 0
    Empty.mId10 = 0
    Empty.mId11 = 0
    Empty.mId12 = 0
    Empty.mId13 = 0
    Empty.mId14 = 0
    Empty.mId15 = 0
    Empty.mId16 = 0
  End Function


  ''' <summary>
  ''' True only when all sixteen bytes match; AndAlso stops comparing at the first byte that
  ''' differs.
  ''' </summary>
  Public Shared Operator =(obj1 As Cardid, obj2 As Cardid) As Boolean
    If obj1.mId1 = obj2.mId1 AndAlso _
        obj1.mId2 = obj2.mId2 AndAlso _
        obj1.mId3 = obj2.mId3 AndAlso _
        obj1.mId4 = obj2.mId4 AndAlso _
        obj1.mId5 = obj2.mId5 AndAlso _
        obj1.mId6 = obj2.mId6 AndAlso _
        obj1.mId7 = obj2.mId7 AndAlso _
        obj1.mId8 = obj2.mId8 AndAlso _
        obj1.mId9 = obj2.mId9 AndAlso _
        obj1.mId10 = obj2.mId10 AndAlso _
        obj1.mId11 = obj2.mId11 AndAlso _
        obj1.mId12 = obj2.mId12 AndAlso _
        obj1.mId13 = obj2.mId13 AndAlso _
        obj1.mId14 = obj2.mId14 AndAlso _
        obj1.mId15 = obj2.mId15 AndAlso _
        obj1.mId16 = obj2.mId16 Then
      Return True
    End If
    Return False
  End Operator

  ''' <summary>
  ''' Exact negation of the = operator, written out in full rather than calling it.
  ''' </summary>
  Public Shared Operator <>(obj1 As Cardid, obj2 As Cardid) As Boolean
    If obj1.mId1 = obj2.mId1 AndAlso _
        obj1.mId2 = obj2.mId2 AndAlso _
        obj1.mId3 = obj2.mId3 AndAlso _
        obj1.mId4 = obj2.mId4 AndAlso _
        obj1.mId5 = obj2.mId5 AndAlso _
        obj1.mId6 = obj2.mId6 AndAlso _
        obj1.mId7 = obj2.mId7 AndAlso _
        obj1.mId8 = obj2.mId8 AndAlso _
        obj1.mId9 = obj2.mId9 AndAlso _
        obj1.mId10 = obj2.mId10 AndAlso _
        obj1.mId11 = obj2.mId11 AndAlso _
        obj1.mId12 = obj2.mId12 AndAlso _
        obj1.mId13 = obj2.mId13 AndAlso _
        obj1.mId14 = obj2.mId14 AndAlso _
        obj1.mId15 = obj2.mId15 AndAlso _
        obj1.mId16 = obj2.mId16 Then
      Return False
    End If
    Return True
  End Operator

  ''' <summary>
  ''' Produces sixteen uppercase two-digit hex bytes joined by colons, always 47 characters, for
  ''' example 01:A2:00:…:FF. new_str accepts this form back unchanged.
  ''' </summary>
  Public Shared Widening Operator CType(obj As Cardid) As String
    Return _
      String.Format("{0:X2}:{1:X2}:{2:X2}:{3:X2}:{4:X2}:{5:X2}:{6:X2}:{7:X2}:{8:X2}:{9:X2}:{10:X2}:{11:X2}:{12:X2}:{13:X2}:{14:X2}:{15:X2}", _
                    obj.mId1, obj.mId2, obj.mId3, obj.mId4, obj.mId5, obj.mId6, obj.mId7, obj.mId8, _
                    obj.mId9, obj.mId10, obj.mId11, obj.mId12, obj.mId13, obj.mId14, obj.mId15, obj.mId16)
  End Operator
  ''' <summary>
  ''' Narrowing because parsing never fails on content: malformed or missing parts silently become
  ''' zero.
  ''' </summary>
  Public Shared Narrowing Operator CType(obj As String) As Cardid
    Return New Cardid(obj)
  End Operator
  ''' <summary>
  ''' Accepts any boxed Cardid. For other types the cast throws and the catch turns that into False.
  ''' DBNull.Value is rejected before the cast is attempted.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    Try
      If obj IsNot DBNull.Value Then
        Dim d2 As Cardid = CType(obj, Cardid)
        If Me = d2 Then
          Return True
        End If
      End If
    Catch ex As Exception
      ' nop.
    End Try
    Return False
  End Function

  ''' <summary>
  ''' Gives the same colon-separated hex text as the widening CType.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return CType(Me, String)
  End Function

  ''' <summary>
  ''' Returns a new constBytesOfCardid-long array on each call, so callers may modify it without
  ''' affecting this value.
  ''' </summary>
  Public Function ToByteArray() As Byte()
    Dim buf() As Byte = New Byte(Constants.constBytesOfCardid - 1) {}
    buf(0) = mId1
    buf(1) = mId2
    buf(2) = mId3
    buf(3) = mId4
    buf(4) = mId5
    buf(5) = mId6
    buf(6) = mId7
    buf(7) = mId8
    buf(8) = mId9
    buf(9) = mId10
    buf(10) = mId11
    buf(11) = mId12
    buf(12) = mId13
    buf(13) = mId14
    buf(14) = mId15
    buf(15) = mId16
    Return buf
  End Function

  ''' <summary>
  ''' Copies only the first sixteen bytes. A null array throws ArgumentNullException, a shorter one
  ''' throws ArgumentException, and bytes past index 15 are ignored.
  ''' </summary>
  Private Sub new_byte(ByVal b() As Byte)
    If b Is Nothing Then
      Throw New ArgumentNullException()
    End If
    If b.Length < Constants.constBytesOfCardid Then
      Throw New ArgumentException()
    End If
    mId1 = b(0)
    mId2 = b(1)
    mId3 = b(2)
    mId4 = b(3)
    mId5 = b(4)
    mId6 = b(5)
    mId7 = b(6)
    mId8 = b(7)
    mId9 = b(8)
    mId10 = b(9)
    mId11 = b(10)
    mId12 = b(11)
    mId13 = b(12)
    mId14 = b(13)
    mId15 = b(14)
    mId16 = b(15)
  End Sub
  Private Sub new_str(ByVal s As String)
    ' Each colon-separated part is parsed as hex. An unparsable part becomes 0, missing parts
    ' become 0, and parts past the sixteenth are ignored. For "0A:zz:FF" the result is 0A, 00, FF
    ' followed by thirteen zero bytes. A null string fails at Split.
    Dim ss() As String = s.Split(New Char() {":"c})
    Dim b() As Byte = New Byte(15) {}
    Dim i As Integer

    For i = 0 To 15
      If i < ss.Length Then
        Try
          ' Convert.ToByte with base 16 throws for text that is not hex or is above FF; the catch
          ' maps that to zero.
          b(i) = Convert.ToByte(ss(i), 16)
        Catch ex As Exception
          b(i) = 0
        End Try

      Else
        b(i) = 0
      End If
    Next
    new_byte(b)
  End Sub
  Private Sub new_cardid(ByVal card As Cardid)
    mId1 = card.mId1
    mId2 = card.mId2
    mId3 = card.mId3
    mId4 = card.mId4
    mId5 = card.mId5
    mId6 = card.mId6
    mId7 = card.mId7
    mId8 = card.mId8
    mId9 = card.mId9
    mId10 = card.mId10
    mId11 = card.mId11
    mId12 = card.mId12
    mId13 = card.mId13
    mId14 = card.mId14
    mId15 = card.mId15
    mId16 = card.mId16
  End Sub
  ''' <summary>
  ''' Orders by the first byte that differs, compared as unsigned values from mId1 to mId16, so
  ''' 01:FF:… sorts before 02:00:…. Returns only -1, 0 or 1.
  ''' </summary>
  Public Function CompareTo(ByVal card As Cardid) As Integer
    Dim ret As Integer = 0
    If mId1 < card.mId1 Then
      ret = -1
    ElseIf mId1 > card.mId1 Then
      ret = 1
    ElseIf mId2 < card.mId2 Then
      ret = -1
    ElseIf mId2 > card.mId2 Then
      ret = 1
    ElseIf mId3 < card.mId3 Then
      ret = -1
    ElseIf mId3 > card.mId3 Then
      ret = 1
    ElseIf mId4 < card.mId4 Then
      ret = -1
    ElseIf mId4 > card.mId4 Then
      ret = 1
    ElseIf mId5 < card.mId5 Then
      ret = -1
    ElseIf mId5 > card.mId5 Then
      ret = 1
    ElseIf mId6 < card.mId6 Then
      ret = -1
    ElseIf mId6 > card.mId6 Then
      ret = 1
    ElseIf mId7 < card.mId7 Then
      ret = -1
    ElseIf mId7 > card.mId7 Then
      ret = 1
    ElseIf mId8 < card.mId8 Then
      ret = -1
    ElseIf mId8 > card.mId8 Then
      ret = 1
    ElseIf mId9 < card.mId9 Then
      ret = -1
    ElseIf mId9 > card.mId9 Then
      ret = 1
    ElseIf mId10 < card.mId10 Then
      ret = -1
    ElseIf mId10 > card.mId10 Then
      ret = 1
    ElseIf mId11 < card.mId11 Then
      ret = -1
    ElseIf mId11 > card.mId11 Then
      ret = 1
    ElseIf mId12 < card.mId12 Then
      ret = -1
    ElseIf mId12 > card.mId12 Then
      ret = 1
    ElseIf mId13 < card.mId13 Then
      ret = -1
    ElseIf mId13 > card.mId13 Then
      ret = 1
    ElseIf mId14 < card.mId14 Then
      ret = -1
    ElseIf mId14 > card.mId14 Then
      ret = 1
    ElseIf mId15 < card.mId15 Then
      ret = -1
    ElseIf mId15 > card.mId15 Then
      ret = 1
    ElseIf mId16 < card.mId16 Then
      ret = -1
    ElseIf mId16 > card.mId16 Then
      ret = 1
    End If
    Return ret
  End Function

  ''' <summary>
  ''' Dispatches on the exact runtime type, accepting a Byte array, a String or a boxed Cardid.
  ''' Nothing throws ArgumentNullException and any other type throws InvalidCastException.
  ''' </summary>
  Public Sub New(ByVal obj As Object)
    If obj Is Nothing Then
      Throw New ArgumentNullException()
    End If
    Dim ty As Type = obj.GetType()
    If ty Is GetType(Byte()) Then
      new_byte(CType(obj, Byte()))
    ElseIf ty Is GetType(String) Then
      new_str(CType(obj, String))
    ElseIf ty Is GetType(Cardid) Then
      new_cardid(CType(obj, Cardid))
    Else
      Throw New InvalidCastException()
    End If
  End Sub
  Public Sub New(ByVal card As Cardid)
    new_cardid(card)
  End Sub
  Public Sub New(ByVal b() As Byte)
    new_byte(b)
  End Sub
  Public Sub New(ByVal s As String)
    new_str(s)
  End Sub


  ''' <summary>
  ''' The sixteen bytes in order: mId1 is byte 0 of ToByteArray and the leftmost pair in the text
  ''' form.
  ''' </summary>
  Private mId1 As Byte
  Private mId2 As Byte
  Private mId3 As Byte
  Private mId4 As Byte
  Private mId5 As Byte
  Private mId6 As Byte
  Private mId7 As Byte
  Private mId8 As Byte
  Private mId9 As Byte
  Private mId10 As Byte
  Private mId11 As Byte
  Private mId12 As Byte
  Private mId13 As Byte
  Private mId14 As Byte
  Private mId15 As Byte
  Private mId16 As Byte
End Structure

''' <summary>
''' Lets designers and property grids show and edit a Cardid as its colon-separated hex string.
''' </summary>
Public Class CardidConverter
  Inherits TypeConverter

  Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
    If sourceType Is GetType(String) Then
      Return True
    Else
      Return MyBase.CanConvertFrom(context, sourceType)
    End If
  End Function

  Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
    ' Only an exact String is converted here; every other value is passed to the base
    ' TypeConverter.
    If value IsNot Nothing AndAlso value.GetType Is GetType(String) Then
      Dim obj As String = CType(value, String)
      Return New Cardid(obj)
    Else
      Return MyBase.ConvertFrom(context, culture, value)
    End If
  End Function

  Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
    If destinationType Is GetType(String) Then
      Return True
    Else
      Return MyBase.CanConvertTo(context, destinationType)
    End If
  End Function

  Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object
    If value IsNot Nothing AndAlso value.GetType Is GetType(Cardid) AndAlso destinationType Is GetType(String) Then
      ' Copies the boxed Cardid through New(Object), then formats the copy with the widening
      ' CType.
      Return CType(New Cardid(value), String)
    Else
      Return MyBase.ConvertTo(context, culture, value, destinationType)
    End If
  End Function
End Class

''' <summary>
''' Pairs a Cardid with the way it was read (IdMode) and the number of its bytes that count
''' (IdSize).
''' </summary>
Public Class UserIdItem
  ''' <summary>
  ''' ユーザーIDの大きさ上限
  ''' </summary>
  Public Const MaxUserIdSize As Byte = 16
  ''' <summary>
  ''' ユーザーIDの大きさ下限
  ''' </summary>
  Public Const MinUserIdSize As Byte = 1
  ''' <summary>
  ''' 再発行番号上限なしデフォルト
  ''' </summary>
  Public Const MaxUserIdReissue As Byte = &H63
  ''' <summary>
  ''' 再発行番号下限
  ''' </summary>
  Public Const MinUserIdReissue As Byte = &H0

  ''' <summary>
  ''' Felica IDmのサイズ
  ''' </summary>
  Public Const FelicaIDm_IdSize As Byte = &H8
  ''' <summary>
  ''' MIFARE IDのサイズ
  ''' </summary>
  Public Const MifareID_IdSize As Byte = &H4

  ''' <summary>
  ''' ID
  ''' </summary>
  <TypeConverter(GetType(CardidConverter))> _
  Public Property Cardid() As Cardid
    Get
      Return mCardid
    End Get
    Set(value As Cardid)
      mCardid = value
    End Set
  End Property
  Private mCardid As Cardid

  ''' <summary>
  ''' IDの大きさ。
  ''' </summary>
  Public Property IdSize() As Byte
    Get
      Return mIdSize
    End Get
    Set(value As Byte)
      ' The check uses the current IdMode, so IdMode must be set first. FelicaId accepts only 8
      ' and MifareId only 4, and in those modes nothing is stored because the IdMode setter has
      ' already fixed the size. The custom modes store any value from 1 to 16. For example, in
      ' FelicaCustomId a value of 20 throws ArgumentOutOfRangeException.
      Select Case mIdMode
        Case IdMode.FelicaId
          If value <> FelicaIDm_IdSize Then
            Throw New ArgumentOutOfRangeException()
          End If
        Case IdMode.MifareId
          If value <> MifareID_IdSize Then
            Throw New ArgumentOutOfRangeException()
          End If
        Case Else
          If value >= MinUserIdSize AndAlso _
          value <= MaxUserIdSize Then
            mIdSize = value
          Else
            Throw New ArgumentOutOfRangeException()
          End If
      End Select
    End Set
  End Property
  ''' <summary>
  ''' Starts at 8 to match the default mode, FelicaId.
  ''' </summary>
  Private mIdSize As Byte = FelicaIDm_IdSize
  ''' <summary>
  ''' ID の種別
  ''' </summary>
  Public Property IdMode() As IdMode
    Get
      Return mIdMode
    End Get
    Set(value As IdMode)
      mIdMode = value
      ' Only the two fixed modes force a size. Switching to a custom mode keeps the previous size,
      ' so going from FelicaId to FelicaCustomId leaves the size at 8.
      Select Case mIdMode
        Case IdMode.FelicaId
          mIdSize = FelicaIDm_IdSize
        Case IdMode.MifareId
          mIdSize = MifareID_IdSize
        Case Else
          ' nop.
      End Select
    End Set
  End Property
  Private mIdMode As IdMode = IdMode.FelicaId

  Public Sub New()
    'nop
  End Sub
  Public Sub New(cardid As Cardid, idmode As IdMode, ByVal idsize As Byte)
    Me.Cardid = cardid
    ' Mode is assigned before size so that the size check runs against the new mode.
    Me.IdMode = idmode
    Me.IdSize = idsize
  End Sub
  ''' <summary>
  ''' Compares mode, size and card bytes by value. Any argument that is not a UserIdItem, including
  ''' Nothing, gives False. The file loaders use this to drop duplicate entries.
  ''' </summary>
  Public Function Equal(ByVal obj As Object) As Boolean
    Dim d2 As UserIdItem = TryCast(obj, UserIdItem)
    If d2 IsNot Nothing AndAlso d2.IdMode = Me.IdMode AndAlso _
        d2.IdSize = Me.IdSize AndAlso d2.Cardid = Me.Cardid Then
      Return True
    End If
    Return False
  End Function
End Class
