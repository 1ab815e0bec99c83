' Holds eight card-read entries, a controller parameter set and a last-update time, and moves them
' to and from CSV and XML files. Each entry has a block, offset, byte count, authentication mode
' and six-byte key. The constructor fills Items with eight blank entries, and both loaders rely on
' that by assigning exactly indexes 0 to 7 through the indexer. Each loader parses into locals
' first and writes Items, CtrlParam and LastUpdate only after the whole file has been read without
' an exception or a failed count check. MifareCustomIdItem holds one entry, and MifareKey is a
' value type keeping the key as six separate bytes, with conversions to and from byte arrays and
' colon-separated hex text.
Option Strict On
Option Explicit On

Imports System.Drawing.Design
Imports System.Text
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

''' <summary>
''' Mifareカスタム
''' </summary>
Public Class MifareCustomId
    ''' <summary>
    ''' A binding list of entries whose sorting comes from PropSortBindingList, so a sort request
    ''' orders the entries by the value of one public item property.
    ''' </summary>
    Public Class MifareCustomIdItemCollection
        Inherits PropSortBindingList(Of MifareCustomIdItem)
    End Class

    ''' <summary>
    ''' Cap on the total byte count returned by IdSize.
    ''' </summary>
    Public Const MaximumIdSize As Integer = 16

    ''' <summary>
    ''' The collection is created once and never replaced; the loaders assign into its slots, so any
    ''' reference to Items held elsewhere stays on the same list.
    ''' </summary>
    Private mItems As New MifareCustomIdItemCollection
    Private mLastUpdate As DateTime
    ''' <summary>
    ''' One shared instance whose serial number, company code, ID mode and ID size are written by
    ''' both save methods and replaced by both load methods.
    ''' </summary>
    Private mCtrlParam As CtrlParam = New CtrlParam

    Public ReadOnly Property CtrlParam As CtrlParam
        Get
            Return mCtrlParam
        End Get
    End Property

    ' アイテム
    Public ReadOnly Property Items As MifareCustomIdItemCollection
        Get
            Return mItems
        End Get
    End Property

    ' 更新日時
    Public Property LastUpdate As DateTime
        Get
            Return mLastUpdate
        End Get
        Set(value As DateTime)
            mLastUpdate = value
        End Set
    End Property

    ' コンストラクター
    Public Sub New()
        ' Exactly eight slots are created here, each by the item's parameterless constructor
        ' through AddNew; LoadCsv and LoadXml assign Items(0) to Items(7) and need these slots to
        ' exist.
        For i As Integer = 0 To 7
            mItems.AddNew()
        Next
    End Sub

    ''' <summary>
    ''' Shared factory for the format error, used by both loaders when a file does not have the
    ''' expected shape.
    ''' </summary>
    Private Function NewFileFormatException() As FileFormatException
        Return New FileFormatException()
    End Function

    ' エラー
    ' ファイル形式が正しくない場合に送出します。
    Public Class FileFormatException
        Inherits Exception

        Public Sub New()
            MyBase.New("MifareカスタムIDのファイルフォーマットが不正です。")
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Sums the Count of every entry and clamps the total to MaximumIdSize; for example counts 4,
    ''' 4, 4, 4 and 4 add up to 20 and give 16, while 3 and 5 give 8.
    ''' </summary>
    Private Function IdSize() As Integer
        Dim ret As Integer = 0

        Dim item As MifareCustomIdItem
        For i As Integer = 0 To Items.Count - 1
            item = Items(i)
            ret += item.Count
        Next

        '上限 16byte
        If ret > MaximumIdSize Then
            ret = MaximumIdSize
        End If

        Return ret
    End Function

    ' ファイル訳
    ' Block,Page,Count
    Public Sub SaveCsv(ByVal filename As String)
        ' Writes a header line, the serial number line, a separator line of sixteen dashes and
        ' then one line per entry, using the system default code page as LoadCsv does. LoadCsv
        ' reads these lines back by position, so the first three lines must keep their order.
        Dim txtLine As String

        ' ID Size
        Dim IdSize As Integer = Me.IdSize

        ' ファイル作成
        Dim writer As StreamWriter = New StreamWriter(filename, False, System.Text.Encoding.Default)

        ' ヘッダー
        txtLine = String.Format("{0},0x{1:X4},0x{2:X4},0x{3:X2},{4},{5:D4},{6:D2},{7:D2},{8:D2},{9:D2},{10:D2}", _
                    Items.Count, 1, mCtrlParam.CtrlCompanyCode, CInt(mCtrlParam.IdMode), IdSize, _
                    mLastUpdate.Year, _
                    mLastUpdate.Month, _
                    mLastUpdate.Day, _
                    mLastUpdate.Hour, _
                    mLastUpdate.Minute, _
                    mLastUpdate.Second _
        )
        ' Header fields are item count, a fixed 1, company code and ID mode in 0x-prefixed hex,
        ' the clamped ID size, then year, month, day, hour, minute and second. Eight entries with
        ' company code 0x12AB, ID mode 2 and total count 20 give a line beginning
        ' 8,0x0001,0x12AB,0x02,16. LoadCsv ignores the second field and needs all eleven fields to
        ' read any of them.
        writer.WriteLine(txtLine)

        'シリアル
        writer.WriteLine(mCtrlParam.SerialNumber)

        ' LoadCsv reads this line without checking its content.
        writer.WriteLine("----------------")
        ' データ
        Dim item As MifareCustomIdItem
        Dim AuthKeyStr As String
        Dim AuthKeyByte As Byte()
        For i As Integer = 0 To Items.Count - 1
            item = Items(i)
            ' Each key is written as 0x followed by its six bytes as twelve upper-case hex digits,
            ' e.g. 0x0102030A0B0C, the fourteen-character form LoadCsv requires.
            AuthKeyStr = "0x"
            AuthKeyByte = item.AuthKey.ToByteArray()
            For j As Integer = 0 To AuthKeyByte.Length - 1
                AuthKeyStr += AuthKeyByte(j).ToString("X2")
            Next

            If Not item Is Nothing Then
                ' Entry field order is Block, Offset, Count, AuthMode as its byte value, then the
                ' key; LoadCsv maps fields 0 to 4 in the same order.
                txtLine = String.Format("{0},{1},{2},{3},{4}", item.Block, item.Offset, item.Count, CByte(item.AuthMode), AuthKeyStr)
                writer.WriteLine(txtLine)
            End If

        Next

        ' Close flushes the buffered writer, so the file content is complete only after this call.
        writer.Close()
    End Sub

    ''' <summary>
    ''' Builds the whole XmlDocument in memory with a UTF-8 declaration and one root element whose
    ''' attributes carry the date and CtrlParam values. It then adds one MifareCustomId child per
    ''' entry and saves everything in one step. LoadXml looks for the same root and child names.
    ''' </summary>
    Public Sub SaveXml(ByVal filename As String)
        ' 基本情報
        Dim attr As XmlAttribute
        ' 文書
        Dim doc As XmlDocument = New XmlDocument
        ' アイテム
        Dim index As Integer
        Dim item As MifareCustomIdItem

        ' タグ
        Dim pi, root As XmlNode
        pi = doc.CreateXmlDeclaration("1.0", "utf-8", Nothing)
        doc.AppendChild(pi)
        root = doc.CreateElement("CylebexMifareCustomId_100")
        doc.AppendChild(root)

        ' タグに情報追加
        ' 更新日時
        attr = doc.CreateAttribute("Date")
        ' The date text follows the current culture's long date and long time patterns; LoadXml
        ' reads it back with Convert.ToDateTime, which also parses with the current culture.
        attr.Value = mLastUpdate.ToLongDateString & " " & _
                        mLastUpdate.ToLongTimeString
        root.Attributes.Append(attr)

        ' シリアル番号
        attr = doc.CreateAttribute("SerialNumber")
        attr.Value = mCtrlParam.SerialNumber
        root.Attributes.Append(attr)

        ' 会社コード
        attr = doc.CreateAttribute("CompanyCode")
        ' The company code is written as four hex digits without a prefix, e.g. 0x12AB becomes
        ' 12AB; LoadXml parses it as base 16.
        attr.Value = mCtrlParam.CtrlCompanyCode.ToString("X4")
        root.Attributes.Append(attr)

        ' ID 長
        attr = doc.CreateAttribute("IDSize")
        ' Here the value stored in CtrlParam.IdSize is written in decimal, not the clamped sum of
        ' entry counts that SaveCsv computes.
        attr.Value = mCtrlParam.IdSize.ToString()
        root.Attributes.Append(attr)

        ' IDモード
        attr = doc.CreateAttribute("IdMode")
        ' The enum is written as its integer value in decimal; LoadXml converts it back with CInt.
        attr.Value = CStr(CInt(mCtrlParam.IdMode))
        root.Attributes.Append(attr)

        ' データ
        For index = 0 To Items.Count - 1
            item = Items(index)

            If Not item Is Nothing Then
                ' タグ作成
                Dim nod As XmlNode
                nod = doc.CreateElement("MifareCustomId")

                ' ブロック
                attr = doc.CreateAttribute("Block")
                attr.Value = CStr(item.Block)
                nod.Attributes.Append(attr)

                ' ページ
                attr = doc.CreateAttribute("Offset")
                attr.Value = CStr(item.Offset)
                nod.Attributes.Append(attr)

                ' カウント
                attr = doc.CreateAttribute("Count")
                attr.Value = CStr(item.Count)
                nod.Attributes.Append(attr)

                ' 認証種別
                attr = doc.CreateAttribute("AuthMode")
                attr.Value = CStr(CByte(item.AuthMode))
                nod.Attributes.Append(attr)

                ' 認証キー
                attr = doc.CreateAttribute("AuthKey")
                ' CStr uses MifareKey's widening conversion, giving colon-separated hex such as
                ' 01:02:03:0A:0B:0C, which LoadXml parses with the MifareKey string constructor.
                attr.Value = CStr(item.AuthKey)
                nod.Attributes.Append(attr)

                ' 追加
                root.AppendChild(nod)
            End If
        Next

        ' データ保存
        doc.Save(filename)
    End Sub

    ' ファイル読込
    Public Sub LoadCsv(ByVal filename As String)
        ' 行
        Dim lines As String()
        ' 会社コード
        Dim companyCode As UShort
        ' データ IDモード
        Dim ID_Mode As IdMode
        ' データ ID長
        Dim idSize As Integer
        ' インデックス
        Dim i As Integer
        ' 項目
        Dim item As MifareCustomIdItem
        ' セパレータ
        Dim separator(0) As Char
        ' アイテム数
        Dim idCount As Integer
        ' リスト
        Dim list As List(Of MifareCustomIdItem)
        ' 最終更新日
        Dim lastupdate As DateTime
        ' シリアル番号
        Dim value As String
        ' 認証キー文字列
        Dim KeyStr As String
        ' 認証キー
        Dim Key() As Byte = New Byte(MifareKey.KeySize - 1) {}

        ' デフォルト引数
        companyCode = &H0
        ' These defaults stand when the header has fewer than eleven fields: company code 0,
        ' FelicaId mode, ID size 0, the current time and an empty serial number.
        ID_Mode = IdMode.FelicaId
        idSize = 0
        lastupdate = DateTime.Now
        value = String.Empty

        ' The Finally block closes the reader even when a conversion in the header or entry lines
        ' throws; such exceptions reach the caller while all current state is still unchanged.
        Dim reader As StreamReader = New StreamReader(filename, System.Text.Encoding.Default)
        Try
            ' ヘッダー
            separator(0) = CChar(",")
            lines = reader.ReadLine().Split(separator)

            ' 空白除去
            For i = 0 To lines.Length - 1
                ' Trimming lets a field such as ' 0x12AB' parse; the base-16 conversions below
                ' accept the 0x prefix SaveCsv writes, and with fewer than eleven fields nothing
                ' from the header is used and idCount stays 0.
                lines(i) = lines(i).Trim()
            Next

            ' アイテム数取得
            idCount = 0

            ' 情報取得
            If lines.Length >= 11 Then
                ' アイテム数
                idCount = Convert.ToInt16(lines(0))
                ' 会社コード
                companyCode = Convert.ToUInt16(lines(2), 16)
                ' IDモード
                ID_Mode = CType(Convert.ToUInt16(lines(3), 16), IdMode)
                ' ID長
                idSize = CInt(lines(4))

                ' 更新日時用データ
                Dim year As Integer = CInt(lines(5))
                ' Date parts are read as decimal numbers; an impossible combination such as month
                ' 13 makes the DateTime constructor throw ArgumentOutOfRangeException, which
                ' aborts the load.
                Dim month As Integer = CInt(lines(6))
                Dim day As Integer = CInt(lines(7))
                Dim hour As Integer = CInt(lines(8))
                Dim minute As Integer = CInt(lines(9))
                Dim second As Integer = CInt(lines(10))

                ' 最終更新日
                lastupdate = New DateTime(year, month, day, hour, minute, second)
            End If

            ' シリアル
            lines = reader.ReadLine().Split(separator)
            ' 空白除去
            For i = 0 To lines.Length - 1
                lines(i) = lines(i).Trim()
            Next
            ' Only the first comma-separated field is kept, so a serial number containing a comma
            ' is cut at that comma.
            If lines.Length >= 1 Then
                ' value文字列取得
                value = lines(0)
            End If

            ' 区切り線 "----------------" 読み飛ばし
            reader.ReadLine()

            ' データ作成
            list = New List(Of MifareCustomIdItem)

            ' データ読込
            While idCount > 0
                ' The loop stops at end of file or as soon as idCount entries are collected, so
                ' lines after the last expected entry are never read.
                If reader.EndOfStream = True Then
                    Exit While
                End If
                If list.Count = idCount Then
                    Exit While
                End If

                lines = reader.ReadLine().Split(separator)

                'Mifareカスタム
                item = New MifareCustomIdItem

                ' A line with fewer than five fields is skipped without being counted, which leads to
                ' the count mismatch below.
                If lines.Length >= 5 Then
                    'ブロック
                    item.Block = CByte(lines(0))
                    'オフセット
                    item.Offset = CByte(lines(1))
                    'カウント
                    item.Count = CByte(lines(2))
                    '認証方式
                    item.AuthMode = CType(CByte(lines(3)), MifareAuthMode)

                    '認証キー
                    ReDim Key(MifareKey.KeySize - 1)
                    ' Only the key field is trimmed; the other four are passed to CByte as they
                    ' are.
                    KeyStr = lines(4).Trim()
                    ' The key must be 0x plus at least twelve hex digits, and the byte pairs start
                    ' at characters 2, 4, 6, 8, 10 and 12, so 0x0102030A0B0C gives 01, 02, 03, 0A,
                    ' 0B, 0C. The ReDim above gives each entry a fresh zero-filled array, so a key
                    ' in another form does not take over the previous entry's bytes.
                    If KeyStr.Length >= 14 AndAlso KeyStr.StartsWith("0x") Then
                        For i = 0 To 5
                            Key(i) = Convert.ToByte(KeyStr.Substring((i * 2) + 2, 2), 16)
                        Next
                    End If
                    '認証キー
                    item.AuthKey = New MifareKey(Key)

                    ' リストに追加
                    list.Add(item)
                End If
            End While
        Finally
            ' ファイル終了
            reader.Close()
        End Try

        ' 問題があったら諦める
        If idCount <> list.Count Then
            ' Raised when the number of collected entries differs from the header count, for
            ' example a count of 3 with only two five-field lines before end of file; Items and
            ' CtrlParam are still untouched at this point.
            Throw NewFileFormatException()
        End If

        ' Slots past the loaded entries are reset to blank items, and entries beyond the eighth
        ' are dropped; a header count of 10 with ten valid lines loads only the first eight.
        For i = 0 To 7
            If i < list.Count Then
                Items(i) = list(i)
            Else
                Items(i) = New MifareCustomIdItem
            End If
        Next

        ' パラメーター
        mCtrlParam.SerialNumber = value
        mCtrlParam.CtrlCompanyCode = companyCode
        mCtrlParam.IdMode = ID_Mode
        ' The header ID size is stored as read, not recomputed from the entries' counts.
        mCtrlParam.IdSize = CByte(idSize)

        ' 更新日時
        mLastUpdate = lastupdate

    End Sub

    ''' <summary>
    ''' Loads the format written by SaveXml. Every root and entry attribute is optional: a missing
    ''' one keeps the default held in the locals or in the new item. A present value that does not
    ''' convert throws and aborts the load before any state changes, and a missing root element
    ''' raises FileFormatException.
    ''' </summary>
    Public Sub LoadXml(ByVal filename As String)

        Dim reader As XmlDocument = New XmlDocument
        Dim i As Integer

        ' 項目
        Dim attr As XmlAttribute
        Dim item As MifareCustomIdItem

        ' リスト
        Dim list As List(Of MifareCustomIdItem) = New List(Of MifareCustomIdItem)

        ' companyCode 会社コード
        Dim companyCode As UShort = 0
        ' ID_Mode     モード
        Dim ID_Mode As IdMode = IdMode.FelicaId
        ' idSize      IDサイズ
        Dim idSize As Byte = 0

        ' 最終更新日
        Dim lastupdate As DateTime = DateTime.Now
        ' シリアル番号
        Dim value As String = String.Empty

        ' ファイル開く
        reader.Load(filename)

        ' ルートノード抽出
        Dim root As XmlNode

        ' With a bare name, SelectSingleNode matches only a document element of exactly that name,
        ' so a file with any other root is rejected below.
        root = reader.SelectSingleNode("CylebexMifareCustomId_100")

        If Not root Is Nothing Then
            ' シリアル番号取得
            attr = root.Attributes("SerialNumber")
            If Not attr Is Nothing Then
                value = attr.Value
            End If

            ' 会社コード取得
            attr = root.Attributes("CompanyCode")
            If Not attr Is Nothing Then
                companyCode = Convert.ToUInt16(attr.Value, 16)
            End If

            ' 最終更新日取得
            attr = root.Attributes("Date")
            If Not attr Is Nothing Then
                lastupdate = Convert.ToDateTime(attr.Value)
            End If
            ' ID長
            attr = root.Attributes("IDSize")
            If Not attr Is Nothing Then
                idSize = CByte(attr.Value)
            End If
            ' IDモード
            attr = root.Attributes("IdMode")
            If Not attr Is Nothing Then
                ID_Mode = CType(CInt(attr.Value), IdMode)
            End If

            ' データ読込
            For Each item_xml As XmlNode In root.ChildNodes
                ' Only MifareCustomId elements count, up to eight. Later ones are
                ' dropped without error.
                If item_xml.Name = "MifareCustomId" AndAlso list.Count < 8 Then
                    'Mifareカスタム
                    item = New MifareCustomIdItem

                    ' オフセット
                    attr = item_xml.Attributes("Offset")
                    If Not attr Is Nothing Then
                        item.Offset = CByte(attr.Value)
                    End If
                    ' ブロック
                    attr = item_xml.Attributes("Block")
                    If Not attr Is Nothing Then
                        item.Block = CByte(attr.Value)
                    End If
                    ' カウント
                    attr = item_xml.Attributes("Count")
                    If Not attr Is Nothing Then
                        item.Count = CByte(attr.Value)
                    End If
                    '認証方式
                    attr = item_xml.Attributes("AuthMode")
                    If Not attr Is Nothing Then
                        item.AuthMode = CType(CByte(attr.Value), MifareAuthMode)
                    End If
                    '認証キー
                    attr = item_xml.Attributes("AuthKey")
                    If Not attr Is Nothing Then
                        ' The key text goes through MifareKey's string parsing, where missing or
                        ' non-hex parts become zero bytes instead of failing.
                        item.AuthKey = New MifareKey(attr.Value)
                    End If
                    ' 追加
                    list.Add(item)
                End If
            Next

            ' 設定
            For i = 0 To 7
                ' As in LoadCsv, slots without a loaded entry become blank items, so nothing from
                ' the previous contents survives.
                If i < list.Count Then
                    Items(i) = list(i)
                Else
                    Items(i) = New MifareCustomIdItem
                End If
            Next

            ' パラメーター
            mCtrlParam.SerialNumber = value
            mCtrlParam.CtrlCompanyCode = companyCode
            ' A file without the IdMode attribute loads as FelicaId.
            mCtrlParam.IdMode = ID_Mode
            mCtrlParam.IdSize = idSize

            ' 更新日時
            mLastUpdate = lastupdate
        Else
            ' ファイル書式不正
            Throw NewFileFormatException()
        End If

    End Sub

End Class

''' <summary>
''' アイテム
''' </summary>
Public Class MifareCustomIdItem
    Public Const AuthKeySize As Integer = 6

    Private mAuthMode As MifareAuthMode
    Private mBlock As Byte
    Private mOffset As Byte
    Private mCount As Byte
    ''' <summary>
    ''' MifareKey is a structure, so an item made with the parameterless constructor holds the
    ''' default key value rather than Nothing, and SaveCsv can call ToByteArray on it.
    ''' </summary>
    Private mAuthKey As MifareKey

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The key array must have at least six elements; MifareKey copies the first six and throws for
    ''' Nothing or a shorter array.
    ''' </summary>
    Public Sub New(_AuthMode As MifareAuthMode, _Block As Byte, _Offset As Byte, _Count As Byte, ByVal _AuthKey As Byte())
        mAuthMode = _AuthMode
        mBlock = _Block
        mOffset = _Offset
        mCount = _Count
        mAuthKey = New MifareKey(_AuthKey)
    End Sub

    ''' <summary>
    ''' Converter that shows a Byte as two upper-case hex digits and parses hex text back; 'ff' and
    ''' '0xFF' both give 255, while text that is not a valid hex byte is reported as
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Class ByteHexConverter
        Inherits TypeConverter
        Public Overloads Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
            If sourceType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function
        Public Overloads Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
            If Not (value Is Nothing) AndAlso value.GetType() Is GetType(String) Then
                Try
                    Return Convert.ToByte(CStr(value), &H10)
                Catch ex As Exception
                    Throw New ArgumentOutOfRangeException()
                End Try
            Else
                Return MyBase.ConvertFrom(context, culture, value)
            End If
        End Function
        Public Overloads Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
            If destinationType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function
        Public Overloads Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As Type) As Object
            ' Only a boxed Byte is formatted here, e.g. 10 becomes 0A; any other value falls back
            ' to the base converter.
            If Not (value Is Nothing) AndAlso destinationType Is GetType(String) AndAlso value.GetType() Is GetType(Byte) Then
                Return (CByte(value)).ToString("X2")
            End If

            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class

    Public Property AuthMode As MifareAuthMode
        Get
            Return mAuthMode
        End Get
        Set(value As MifareAuthMode)
            mAuthMode = value
        End Set
    End Property

    Public Property Block As Byte
        Get
            Return mBlock
        End Get
        Set(value As Byte)
            mBlock = value
        End Set
    End Property

    Public Property Offset As Byte
        Get
            Return mOffset
        End Get
        Set(value As Byte)
            mOffset = value
        End Set
    End Property

    Public Property Count As Byte
        Get
            Return mCount
        End Get
        Set(value As Byte)
            mCount = value
        End Set
    End Property

    <TypeConverter(GetType(MifareKeyConverter))> _
    Public Property AuthKey As MifareKey
        Get
            Return mAuthKey
        End Get
        Set(value As MifareKey)
            mAuthKey = value
        End Set
    End Property

End Class

''' <summary>
''' Six-byte key stored in separate fields so it copies by value; equality, ordering and text
''' conversion all treat the bytes in order from mKey1 to mKey6.
''' </summary>
Public Structure MifareKey
    Public Const KeySize As Integer = 6

    Private mKey1 As Byte
    Private mKey2 As Byte
    Private mKey3 As Byte
    Private mKey4 As Byte
    Private mKey5 As Byte
    Private mKey6 As Byte

    ' オブジェクトが等しい場合に値を返します。
    Public Shared Operator =(ByVal obj1 As MifareKey, ByVal obj2 As MifareKey) As Boolean
        If obj1.mKey1 = obj2.mKey1 AndAlso _
            obj1.mKey2 = obj2.mKey2 AndAlso _
            obj1.mKey3 = obj2.mKey3 AndAlso _
            obj1.mKey4 = obj2.mKey4 AndAlso _
            obj1.mKey5 = obj2.mKey5 AndAlso _
            obj1.mKey6 = obj2.mKey6 Then

            Return True
        Else
            Return False
        End If
    End Operator

    ' オブジェクトが等しくない場合に値を返します。
    Public Shared Operator <>(ByVal obj1 As MifareKey, ByVal obj2 As MifareKey) As Boolean
        ' Exact negation of the = operator, written out byte by byte.
        If obj1.mKey1 = obj2.mKey1 AndAlso _
            obj1.mKey2 = obj2.mKey2 AndAlso _
            obj1.mKey3 = obj2.mKey3 AndAlso _
            obj1.mKey4 = obj2.mKey4 AndAlso _
            obj1.mKey5 = obj2.mKey5 AndAlso _
            obj1.mKey6 = obj2.mKey6 Then

            Return False
        Else
            Return True
        End If
    End Operator

    ' 内部データを取得します。
    Public Shared Widening Operator CType(ByVal obj As MifareKey) As String
        ' Formats each byte as two upper-case hex digits joined by colons, e.g. bytes 1, 2, 3, 10,
        ' 11, 12 give 01:02:03:0A:0B:0C; new_str parses this form back.
        Return String.Format("{0:X2}:{1:X2}:{2:X2}:{3:X2}:{4:X2}:{5:X2}", obj.mKey1, obj.mKey2, obj.mKey3, obj.mKey4, obj.mKey5, obj.mKey6)
    End Operator

    ' 内部データを設定します。
    Public Shared Narrowing Operator CType(ByVal obj As String) As MifareKey
        Return New MifareKey(obj)
    End Operator

    ' 文字列として表現します。
    Public Overrides Function ToString() As String
        ' CStr invokes the widening operator above, so ToString yields the colon-separated hex
        ' text.
        Return CStr(Me)
    End Function

    ' バイト配列として表現します。
    Public Function ToByteArray() As Byte()
        ' Returns a new array on each call, so callers can change it without affecting the key.
        Dim ret() As Byte = New Byte(MifareKey.KeySize - 1) {}
        ret(0) = Me.mKey1
        ret(1) = Me.mKey2
        ret(2) = Me.mKey3
        ret(3) = Me.mKey4
        ret(4) = Me.mKey5
        ret(5) = Me.mKey6
        Return ret
    End Function

    ' 初期化
    Private Sub new_byte(ByVal b As Byte())
        If b Is Nothing Then
            Throw New ArgumentNullException()
        End If
        ' A longer array is accepted and only its first six bytes are used.
        If b.Length < MifareKey.KeySize Then
            Throw New ArgumentOutOfRangeException()
        End If

        Me.mKey1 = b(0)
        Me.mKey2 = b(1)
        Me.mKey3 = b(2)
        Me.mKey4 = b(3)
        Me.mKey5 = b(4)
        Me.mKey6 = b(5)
    End Sub

    ' 初期化
    Private Sub new_str(ByVal s As String)
        ' Parts are read as base-16 bytes in order; a missing part, or one that is not a valid
        ' byte such as ZZ or 1FF, becomes 0 instead of failing. For example 12:34 gives 12 34 00
        ' 00 00 00, and parts after the sixth are ignored.
        Dim b() As String = s.Split(New Char() {":"c})
        Dim ret() As Byte = New Byte(MifareKey.KeySize - 1) {}
        For i As Integer = 0 To MifareKey.KeySize - 1
            If i < b.Length Then
                Try
                    ret(i) = Convert.ToByte(b(i), &H10)
                Catch ex As Exception
                    ret(i) = &H0
                End Try
            Else
                ret(i) = &H0
            End If
        Next i

        ' The array always has six elements here, so the length check in new_byte cannot fail on
        ' this path.
        Me.new_byte(ret)
    End Sub

    Private Sub new_mifarekey(ByVal key As MifareKey)
        Me.mKey1 = key.mKey1
        Me.mKey2 = key.mKey2
        Me.mKey3 = key.mKey3
        Me.mKey4 = key.mKey4
        Me.mKey5 = key.mKey5
        Me.mKey6 = key.mKey6
    End Sub

    ' 比較した結果を返します。
    Public Function CompareTo(ByVal key As MifareKey) As Integer
        Dim ret As Integer = 0

        ' Orders keys lexicographically from the first byte to the last, returning -1, 0 or 1; for
        ' 01:FF:... against 02:00:... the first byte decides and the result is -1.
        If Me.mKey1 < key.mKey1 Then
            ret = -1
        ElseIf Me.mKey1 > key.mKey1 Then
            ret = 1
        ElseIf Me.mKey2 < key.mKey2 Then
            ret = -1
        ElseIf Me.mKey2 > key.mKey2 Then
            ret = 1
        ElseIf Me.mKey3 < key.mKey3 Then
            ret = -1
        ElseIf Me.mKey3 > key.mKey3 Then
            ret = 1
        ElseIf Me.mKey4 < key.mKey4 Then
            ret = -1
        ElseIf Me.mKey4 > key.mKey4 Then
            ret = 1
        ElseIf Me.mKey5 < key.mKey5 Then
            ret = -1
        ElseIf Me.mKey5 > key.mKey5 Then
            ret = 1
        ElseIf Me.mKey6 < key.mKey6 Then
            ret = -1
        ElseIf Me.mKey6 > key.mKey6 Then
            ret = 1
        End If

        Return ret
    End Function

#Region "コンストラクタ"

    ' 初期化します。
    Public Sub New(ByVal obj As Object)
        ' Dispatches on the runtime type, so a boxed Byte(), String or MifareKey reaches the
        ' matching initializer and any other type throws InvalidCastException; the typed overloads
        ' below are used when the argument's static type is already known.
        If obj Is Nothing Then
            Throw New ArgumentNullException
        ElseIf obj.GetType Is GetType(Byte()) Then
            Me.new_byte(CType(obj, Byte()))
        ElseIf obj.GetType Is GetType(String) Then
            Me.new_str(CType(obj, String))
        ElseIf obj.GetType Is GetType(MifareKey) Then
            Me.new_mifarekey(CType(obj, MifareKey))
        Else
            Throw New InvalidCastException
        End If
    End Sub

    ' 初期化します。
    Public Sub New(ByVal key As MifareKey)
        new_mifarekey(key)
    End Sub

    ' バイト配列として初期化します。
    Public Sub New(ByVal b() As Byte)
        Me.new_byte(b)
    End Sub

    ' 文字列から初期化します。
    Public Sub New(ByVal s As String)
        Me.new_str(s)
    End Sub

#End Region

End Structure
