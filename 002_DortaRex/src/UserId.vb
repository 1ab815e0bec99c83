' Keeps the list of user card IDs together with the control card parameters and the last update
' time, and reads and writes them as CSV or XML files. Both loaders first parse into local
' variables and a temporary list, skipping entries that equal an earlier one by UserIdItem.Equal.
' They replace Items and the CtrlParam values only after the whole file has parsed. Any error
' while loading reaches the caller as UserId.FileFormatException, wrapping the original error when
' there is one. SendTimeoutException is a TimeoutException whose default message reads "send
' timeout".
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices


''' <summary>
''' 送信タイムアウト例外
''' </summary>
Public Class SendTimeoutException
  Inherits TimeoutException


  Public Sub New()
    MyBase.New("送信タイムアウト")
  End Sub

  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub

  Public Sub New(ByVal message As String, ByVal innerException As Exception)
    MyBase.New(message, innerException)
  End Sub

End Class


''' <summary>
''' ユーザーID
''' </summary>
Public Class UserId
  ''' <summary>
  ''' Root element name of the XML file; LoadXml uses it to recognise the format.
  ''' </summary>
  Private Const HeaderName As String = "CylebexUserId_100"
  Private Const HeaderDate As String = "Date"
  Private Const HeaderSerialNumber As String = "SerialNumber"
  Private Const HeaderCompanyCode As String = "CompanyCode"
  Private Const HeaderIdMode As String = "IdMode"
  Private Const HeaderIdSize As String = "IdSize"
  ''' <summary>
  ''' Element and attribute names for each user ID entry in the XML file.
  ''' </summary>
  Private Const ParamUserId As String = "Userid"
  Private Const ParamId As String = "ID"
  Private Const ParamIdSize As String = "IdSize"
  Private Const ParamIdMode As String = "IdMode"

  '制御カードバイナリイメージのパラメーター
  Private mCtrlParam As CtrlParam = New CtrlParam()
  Private mLastUpdate As DateTime
  Private mItems As UserIdItemCollection = New UserIdItemCollection()

  ''' <summary>
  ''' 送信回数
  ''' </summary>
  Public Property SendCount() As Integer
    Get
      Return mSendCount
    End Get
    Set(ByVal value As Integer)
      mSendCount = value
    End Set
  End Property
  Private mSendCount As Integer
  ''' <summary>
  ''' ユーザーID一覧
  ''' </summary>
  Public ReadOnly Property Items() As UserIdItemCollection
    Get
      Return mItems
    End Get
  End Property
  ''' <summary>
  ''' 制御カードバイナリイメージのパラメーター
  ''' </summary>
  Public Property CtrlParam() As CtrlParam
    Get
      Return mCtrlParam
    End Get
    Set(ByVal value As CtrlParam)
      mCtrlParam = value
    End Set
  End Property
  ''' <summary>
  ''' 最終データ更新日時
  ''' </summary>
  Public Property LastUpdate() As DateTime
    Get
      Return mLastUpdate
    End Get
    Set(ByVal value As DateTime)
      mLastUpdate = value
    End Set
  End Property

  ''' <summary>
  ''' csv形式でファイル書き込み
  ''' </summary>
  ''' <param name="filename">書き込み先ファイル名</param>
  ''' <remarks></remarks>
  Public Sub SaveCsv(ByVal filename As String)
    Dim dtParam As Date = DateTime.Now
    Dim i As Integer, j As Integer, strLine As String
    Dim sw As StreamWriter = Nothing
    Try
      sw = New StreamWriter(filename)
      ' Header layout: entry count, a fixed 0x0000 field, company code as four hex digits, IdMode
      ' as two hex digits, IdSize in decimal, then year, month, day, hour, minute and second. For
      ' 3 items, company code 12AB, mode FelicaId and size 8, the line begins
      ' "3,0x0000,0x12AB,0x00,8,".
      strLine = String.Format("{0},0x{1:X4},0x{2:X4},0x{3:X2},{4},{5:D4},{6:D2},{7:D2},{8:D2},{9:D2},{10:D2}", mItems.Count, 0, _
      mCtrlParam.CtrlCompanyCode, CInt(mCtrlParam.IdMode), mCtrlParam.IdSize, mLastUpdate.Year, _
      mLastUpdate.Month, mLastUpdate.Day, mLastUpdate.Hour, mLastUpdate.Minute, mLastUpdate.Second)

      sw.WriteLine(strLine)
      sw.WriteLine(mCtrlParam.SerialNumber)
      ' The third line is a separator that LoadCsv reads and discards.
      sw.WriteLine("----------------")

      For i = 0 To mItems.Count - 1
        Dim uit As UserIdItem = mItems.Item(i)
        Dim strId As String = String.Empty
        Dim b() As Byte = uit.Cardid.ToByteArray()
        strLine = String.Empty
        For j = 0 To b.Length - 1
          strLine += (b(j)).ToString("X2")
        Next
        ' Writes one line per item: 0x followed by 32 hex digits, then size and mode as two
        ' decimal digits each, for example 0x01…FF,08,00.
        sw.WriteLine(String.Format("0x{0},{1:D2},{2:D2}", strLine, uit.IdSize, CByte(uit.IdMode)))
      Next i
    Catch ex As Exception
      ' Rethrows unchanged; the Finally block still closes the writer on both the success and the
      ' failure path.
      Throw
    Finally
      If sw IsNot Nothing Then
        sw.Close()
        sw = Nothing
      End If
    End Try

  End Sub
  ''' <summary>
  ''' xml形式でファイル書き込み
  ''' </summary>
  ''' <param name="filename">書き込み先ファイル名</param>
  ''' <remarks></remarks>
  Public Sub SaveXml(ByVal filename As String)
    Dim doc As New System.Xml.XmlDocument()
    ' 宣言の作成( <?xml version="1.0" encoding="utf-8"? )  
    Dim dec As System.Xml.XmlDeclaration = doc.CreateXmlDeclaration("1.0", "utf-8", Nothing)
    ' 宣言の追加  
    doc.AppendChild(dec)

    Dim root As System.Xml.XmlNode = doc.CreateElement(HeaderName)
    Dim oAt As System.Xml.XmlAttribute = doc.CreateAttribute(HeaderDate)

    ' Uses the current culture's long date and time formats. LoadXml parses this back with
    ' Convert.ToDateTime under the current culture, so reading it back depends on a matching
    ' culture.
    oAt.Value = mLastUpdate.ToLongDateString() + " " + mLastUpdate.ToLongTimeString()
    root.Attributes.Append(oAt)
    oAt = doc.CreateAttribute(HeaderSerialNumber)
    oAt.Value = mCtrlParam.SerialNumber
    root.Attributes.Append(oAt)
    oAt = doc.CreateAttribute(HeaderCompanyCode)
    oAt.Value = mCtrlParam.CtrlCompanyCode.ToString("X4")
    root.Attributes.Append(oAt)
    oAt = doc.CreateAttribute(HeaderIdMode)
    oAt.Value = CInt(mCtrlParam.IdMode).ToString
    root.Attributes.Append(oAt)
    oAt = doc.CreateAttribute(HeaderIdSize)
    oAt.Value = mCtrlParam.IdSize.ToString
    root.Attributes.Append(oAt)

    doc.AppendChild(root)
    For i As Integer = 0 To mItems.Count - 1
      Dim uit As UserIdItem = mItems.Item(i)
      ' Entries that are Nothing are skipped.
      If uit IsNot Nothing Then
        Dim item As System.Xml.XmlNode = doc.CreateElement(ParamUserId)
        oAt = doc.CreateAttribute(ParamId)
        ' The implicit conversion goes through Cardid's widening CType, which gives the
        ' colon-separated hex form.
        oAt.Value = uit.Cardid
        item.Attributes.Append(oAt)
        oAt = doc.CreateAttribute(ParamIdSize)
        oAt.Value = uit.IdSize
        item.Attributes.Append(oAt)
        oAt = doc.CreateAttribute(ParamIdMode)
        oAt.Value = uit.IdMode
        item.Attributes.Append(oAt)
        root.AppendChild(item)
      End If
    Next
    ' Save replaces any existing file of that name.
    doc.Save(filename)
  End Sub
  ''' <summary>
  ''' csv形式でファイル読み込み
  ''' </summary>
  ''' <param name="filename">対象ファイル名</param>
  ''' <remarks></remarks>
  Public Sub LoadCsv(ByVal filename As String)
    Dim count As Integer = 0, index As Integer = 0, cc As UInt16 = 0, dt As DateTime, reader As StreamReader = Nothing, s As String
    Dim elements() As String, ct As IdMode = IdMode.FelicaId, cs As Byte = 0, sn As String = String.Empty
    Dim arItems As New List(Of UserIdItem)
    Dim i As Integer, year As Integer, month As Integer, day As Integer, hour As Integer, min As Integer, sec As Integer
    Dim separator As Char() = New Char(0) {}
    separator(0) = ","c
    Try
      reader = New StreamReader(filename, Encoding.Default)
      s = reader.ReadLine()
      elements = s.Split(separator)
      For i = 0 To elements.Length - 1
        elements(i) = elements(i).Trim
      Next
      ' With fewer than eleven header fields, count stays 0 and dt keeps its default. No rows are
      ' then read, and the load succeeds with an empty list.
      If elements.Length >= 11 Then
        count = CInt(elements(0))
        ' Base-16 conversion accepts the 0x prefix that SaveCsv writes.
        cc = Convert.ToUInt16(elements(2), 16)
        ct = CType(Convert.ToInt32(elements(3), 16), IdMode)
        cs = Convert.ToByte(elements(4))
        year = CInt(elements(5))
        month = CInt(elements(6))
        day = CInt(elements(7))
        hour = CInt(elements(8))
        min = CInt(elements(9))
        sec = CInt(elements(10))
        dt = New DateTime(year, month, day, hour, min, sec)
      End If
      ' A count above constUserIdListSize rejects the file.
      If count > Constants.constUserIdListSize Then
        Throw New UserId.FileFormatException()
      End If
      s = reader.ReadLine()
      elements = s.Split(separator)
      ' 空白を除く。
      For i = 0 To elements.Length - 1
        elements(i) = elements(i).Trim
      Next
      If elements.Length >= 1 Then
        sn = elements(0)
      End If
      ' Discards the separator line.
      s = reader.ReadLine()
      arItems.Clear()
      ' Reads at most count rows; any lines after that are ignored.
      While Not reader.EndOfStream AndAlso index < count
        Dim buf(Constants.constBytesOfCardid - 1) As Byte
        s = reader.ReadLine()
        elements = s.Split(separator)
        For i = 0 To elements.Length - 1
          elements(i) = elements(i).Trim
        Next
        If elements.Length >= 1 Then

          Dim item As New UserIdItem()
          For i = 0 To buf.Length - 1
            ' Skips the 0x prefix: byte i is the two hex characters starting at position 2 + 2i. A
            ' field shorter than 34 characters makes Substring throw, which ends as a
            ' FileFormatException.
            buf(i) = Convert.ToByte(elements(0).Substring(i * 2 + 2, 2), 16)
          Next
          If elements.Length >= 3 Then
            ' Mode is set before size because the IdSize setter checks against the current mode.
            ' Rows without per-item fields fall back to the header's mode and size.
            item.IdMode = CType(Convert.ToByte(elements(2)), IdMode)
            item.IdSize = Convert.ToByte(elements(1))
          Else
            item.IdMode = ct
            item.IdSize = cs
          End If
          item.Cardid = New Cardid(buf)
          Dim dup As Boolean = False
          For i = 0 To arItems.Count - 1
            Dim uit As UserIdItem = arItems.Item(i)
            If item.Equal(uit) Then
              dup = True
              Exit For
            End If
          Next
          If Not dup Then
            arItems.Add(item)
          End If
          ' Duplicates still count toward index, so the header count must equal every data row
          ' read, duplicates included.
          index += 1
        End If
      End While
      ' Fewer rows than announced, such as a file that ends early, rejects the whole file.
      If count <> index Then
        Throw New UserId.FileFormatException()
      End If
    Catch ex As UserId.FileFormatException
      Throw
    Catch ex As Exception
      Throw New UserId.FileFormatException(ex)
    Finally
      If reader IsNot Nothing Then
        reader.Close()
      End If
    End Try

    ' Reached only when parsing succeeded; an earlier failure leaves Items, CtrlParam and
    ' LastUpdate unchanged.
    mItems.Clear()

    For i = 0 To arItems.Count - 1
      mItems.Add(arItems.Item(i))
    Next

    mCtrlParam.CtrlCompanyCode = cc
    mCtrlParam.IdMode = ct
    mCtrlParam.IdSize = cs
    mCtrlParam.SerialNumber = sn
    mLastUpdate = dt
  End Sub
  ''' <summary>
  ''' xml形式でファイル読み込み
  ''' </summary>
  ''' <param name="filename">対象ファイル名</param>
  ''' <remarks></remarks>
  Public Sub LoadXml(ByVal filename As String)
    Dim cc As UInt16 = 0, ct As IdMode, cs As Integer, dt As DateTime, sn As String = String.Empty
    Try
      Dim doc As New System.Xml.XmlDocument()
      Dim attr As System.Xml.XmlAttribute
      Dim node As System.Xml.XmlNode
      Dim arItems As New List(Of UserIdItem)
      Dim i As Integer
      ' Setting this to Nothing stops XmlDocument from resolving external resources such as DTDs
      ' while loading.
      doc.XmlResolver = Nothing
      doc.Load(filename)

      ' With a bare name and no axis, this matches only a document element with that name.
      node = doc.SelectSingleNode(HeaderName)
      If node Is Nothing Then
        Throw New UserId.FileFormatException()
      End If
      attr = node.Attributes(HeaderSerialNumber)
      If attr IsNot Nothing Then
        sn = attr.Value
      End If
      attr = node.Attributes(HeaderCompanyCode)
      If attr IsNot Nothing Then
        cc = Convert.ToUInt16(attr.Value, 16)
      End If
      attr = node.Attributes(HeaderDate)
      If attr IsNot Nothing Then
        dt = Convert.ToDateTime(attr.Value)
      End If
      ' A missing header attribute keeps its default: empty serial number, zero company code, mode
      ' and size, and a default DateTime.
      attr = node.Attributes(HeaderIdMode)
      If attr IsNot Nothing Then
        ct = CType(CInt(attr.Value), IdMode)
      End If
      attr = node.Attributes(HeaderIdSize)
      If attr IsNot Nothing Then
        ' CByte throws outside 0 to 255 before anything is replaced, and the catch below reports
        ' that as FileFormatException.
        cs = CByte(attr.Value)
      End If
      ' Only child elements named by ParamUserId become items, and unlike LoadCsv there is no
      ' limit on their number.
      For Each nitem As System.Xml.XmlNode In node.ChildNodes
        If nitem.Name = ParamUserId Then
          Dim item As New UserIdItem()
          attr = nitem.Attributes(ParamId)
          If attr IsNot Nothing Then
            ' An entry without an ID attribute keeps the all-default Cardid.
            item.Cardid = New Cardid(attr.Value)
          End If
          attr = nitem.Attributes(ParamIdMode)
          If attr IsNot Nothing Then
            ' Mode is set before size because the IdSize setter validates against the mode.
            item.IdMode = CType(CInt(attr.Value), IdMode)
          End If
          attr = nitem.Attributes(ParamIdSize)
          If attr IsNot Nothing Then
            item.IdSize = CByte(attr.Value)
          End If
          Dim dup As Boolean = False
          For i = 0 To arItems.Count - 1
            Dim uit As UserIdItem = arItems.Item(i)
            If item.Equal(uit) Then
              dup = True
              Exit For
            End If
          Next
          If Not dup Then
            arItems.Add(item)
          End If

        End If
      Next
      ' The list and parameters are replaced only after every entry has parsed.
      mItems.Clear()

      For i = 0 To arItems.Count - 1
        mItems.Add(arItems.Item(i))
      Next
      mCtrlParam.CtrlCompanyCode = cc
      mCtrlParam.SerialNumber = sn
      mCtrlParam.IdMode = ct
      mCtrlParam.IdSize = CByte(cs)
      mLastUpdate = dt
    Catch ex As UserId.FileFormatException
      Throw
    Catch ex As Exception
      Throw New UserId.FileFormatException(ex)
    Finally
    End Try
  End Sub

  ''' <summary>
  ''' ユーザーID一覧が持つコレクションクラス
  ''' </summary>
  Public Class UserIdItemCollection
    Inherits PropSortBindingList(Of UserIdItem)
  End Class

  ''' <summary>
  ''' ユーザーID一覧のファイルフォーマットが不正である
  ''' </summary>
  Public Class FileFormatException
    Inherits FormatException

    ''' <summary>
    ''' The default message comes from the resource StrException_UserIdFileFormat.
    ''' </summary>
    Public Sub New()
      MyBase.New(My.Resources.StrException_UserIdFileFormat)
    End Sub

    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
      MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal innerException As Exception)
      MyBase.New(My.Resources.StrException_UserIdFileFormat, innerException)
    End Sub
  End Class
End Class
