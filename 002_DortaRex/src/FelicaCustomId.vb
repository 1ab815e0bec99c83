''' <summary>
''' Keeps a list of item records together with a CtrlParam and a last-update time, and writes or
''' reads them as CSV or XML files. The constructor creates eight items, and every save and load
''' works on slots 0 to 7. LoadCsv reads the whole file into locals and checks the item count before
''' it touches any field. The CSV header stores an ID size computed from the item Counts and capped
''' at MaximumIdSize, while the XML stores CtrlParam.IdSize as it stands. FileFormatException is
''' thrown when LoadCsv finds an item count mismatch or LoadXml finds no expected root element.
''' </summary>
Public Class FelicaCustomId
    ''' <summary>
    ''' Upper bound that IdSize applies to the summed item Counts; with counts 8, 6 and 4, the sum
    ''' 18 is written as 16.
    ''' </summary>
    Public Const MaximumIdSize As Integer = 16
    ''' <summary>
    ''' Filled with eight items by the constructor; the loaders replace entries by index 0 to 7
    ''' rather than adding new ones.
    ''' </summary>
    Private mItems As New FelicaCustomIdItemCollection
    Private mLastUpdate As DateTime
    Private mCtrlParam As New CtrlParam
    Public ReadOnly Property CtrlParam() As CtrlParam
        Get
            Return mCtrlParam
        End Get
    End Property
    Public ReadOnly Property Items() As FelicaCustomIdItemCollection
        Get
            Return mItems
        End Get
    End Property
    Public Property LastUpdate() As DateTime
        Get
            Return mLastUpdate
        End Get
        Set(ByVal value As DateTime)
            mLastUpdate = value
        End Set
    End Property
    ''' <summary>
    ''' Sums Count over every item, where empty items add 0, then clamps the total to MaximumIdSize.
    ''' </summary>
    Private Function IdSize() As Integer
        Dim ret As Integer = 0
        For index As Integer = 0 To mItems.Count - 1
            Dim item As FelicaCustomIdItem = mItems.Item(index)
            ret += item.Count
        Next
        If ret > MaximumIdSize Then
            ret = MaximumIdSize
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Writes three header lines (parameters, serial, separator) followed by one line per non-null
    ''' item; LoadCsv expects exactly this order.
    ''' </summary>
    Public Sub SaveCsv(ByVal filename As String)
        Dim str As String
        Dim tIdSize As Integer = IdSize()
        ' Passing False truncates an existing file, and Encoding.Default matches the encoding
        ' LoadCsv reads with.
        Dim fw As New System.IO.StreamWriter(filename, False, System.Text.Encoding.Default)
        ' Header fields in order: item count, the constant 1, company code as 0x plus four hex
        ' digits, IdMode as 0x plus two hex digits, the capped ID size, then year, month, day,
        ' hour, minute and second zero-padded; for example, company code 0xA1 and IdMode 1 come
        ' out as 0x00A1 and 0x01.
        str = String.Format("{0},0x{1:X4},0x{2:X4},0x{3:X2},{4},{5:D4},{6:D2},{7:D2},{8:D2},{9:D2},{10:D2}", _
                   mItems.Count, _
                   1, _
                   mCtrlParam.CtrlCompanyCode, _
                   CInt(mCtrlParam.IdMode), _
                   tIdSize, _
                   mLastUpdate.Year, _
                   mLastUpdate.Month, _
                   mLastUpdate.Day, _
                   mLastUpdate.Hour, _
                   mLastUpdate.Minute, _
                   mLastUpdate.Second)
        fw.WriteLine(str)
        fw.WriteLine(mCtrlParam.SerialNumber)
        ' LoadCsv reads this separator line and discards it without checking its content.
        fw.WriteLine("----------------")

        For index As Integer = 0 To mItems.Count - 1
            Dim item As FelicaCustomIdItem = mItems.Item(index)
            If item IsNot Nothing Then
                ' Service is written as 0x plus four hex digits, and block, offset and count in
                ' decimal, for example 0x0100,2,4,8.
                str = String.Format("0x{0:X4},{1},{2},{3}", _
                            item.Service, _
                            item.Block, _
                            item.Offset, _
                            item.Count)
                fw.WriteLine(str)
            End If
        Next

        fw.Close()
    End Sub
    ''' <summary>
    ''' Produces a UTF-8 document whose root element carries the parameters as attributes, with one
    ''' UserIdSetting child for each non-null item.
    ''' </summary>
    Public Sub SaveXml(ByVal filename As String)
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim xmlItem As System.Xml.XmlNode
        Dim xmlAttr As System.Xml.XmlAttribute
        Dim root As System.Xml.XmlNode

        Dim xmlDec As System.Xml.XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing)
        xmlDoc.AppendChild(xmlDec)

        root = xmlDoc.CreateElement("CylebexUserIdSetting_100")
        xmlDoc.AppendChild(root)

        xmlAttr = xmlDoc.CreateAttribute("Date")
        ' Uses the current culture's long date and time patterns; LoadXml parses the value back
        ' with Convert.ToDateTime, also under the current culture, so the writing and reading
        ' cultures must agree.
        xmlAttr.Value = mLastUpdate.ToLongDateString & " " & mLastUpdate.ToLongTimeString
        root.Attributes.Append(xmlAttr)
        xmlAttr = xmlDoc.CreateAttribute("SerialNumber")
        xmlAttr.Value = mCtrlParam.SerialNumber
        root.Attributes.Append(xmlAttr)
        xmlAttr = xmlDoc.CreateAttribute("CompanyCode")
        ' Four hex digits without a 0x prefix; LoadXml parses it with base 16.
        xmlAttr.Value = mCtrlParam.CtrlCompanyCode.ToString("X4")
        root.Attributes.Append(xmlAttr)
        xmlAttr = xmlDoc.CreateAttribute("IDSize")
        ' Taken from CtrlParam.IdSize, not from the capped sum that SaveCsv writes.
        xmlAttr.Value = mCtrlParam.IdSize.ToString()
        root.Attributes.Append(xmlAttr)
        xmlAttr = xmlDoc.CreateAttribute("IdMode")
        xmlAttr.Value = CInt(mCtrlParam.IdMode).ToString()
        root.Attributes.Append(xmlAttr)

        For index As Integer = 0 To mItems.Count - 1
            Dim item As FelicaCustomIdItem = mItems.Item(index)
            If item IsNot Nothing Then
                xmlItem = xmlDoc.CreateElement("UserIdSetting")

                xmlAttr = xmlDoc.CreateAttribute("Service")
                ' The implicit UInt16-to-String conversion writes Service in decimal, unlike the
                ' hex used in the CSV; LoadXml reads it back through the matching implicit decimal
                ' conversion.
                xmlAttr.Value = item.Service
                xmlItem.Attributes.Append(xmlAttr)

                xmlAttr = xmlDoc.CreateAttribute("Block")
                xmlAttr.Value = item.Block
                xmlItem.Attributes.Append(xmlAttr)

                xmlAttr = xmlDoc.CreateAttribute("Offset")
                xmlAttr.Value = item.Offset
                xmlItem.Attributes.Append(xmlAttr)

                xmlAttr = xmlDoc.CreateAttribute("Count")
                xmlAttr.Value = item.Count
                xmlItem.Attributes.Append(xmlAttr)

                root.AppendChild(xmlItem)
            End If
        Next
        xmlDoc.Save(filename)
    End Sub
    ''' <summary>
    ''' Parses the layout SaveCsv writes: a parameter line, a serial line, a separator line, then
    ''' the item lines.
    ''' </summary>
    Public Sub LoadCsv(ByVal filename As String)
        Dim str As String
        Dim buff() As String
        Dim ctrlCompanyCode As UInt16 = 0
        Dim tIdMode As IdMode = IdMode.FelicaId
        Dim tIdSize As Integer = 0
        Dim dtLastUpdate As DateTime = Date.Now
        Dim serial As String = String.Empty
        Dim item As FelicaCustomIdItem
        Dim fr As New System.IO.StreamReader(filename, System.Text.Encoding.Default)
        Dim c(0) As Char
        Dim count As Integer
        Dim lst As New List(Of FelicaCustomIdItem)
        c(0) = ","
        Try
            'key
            str = fr.ReadLine
            buff = str.Split(c)
            For index As Integer = 0 To buff.Length - 1
                buff(index) = buff(index).Trim
            Next
            count = 0
            ' A header with fewer than 11 fields leaves count at 0, so the load succeeds only when
            ' no item lines are expected, and the other parameters keep their defaults.
            If buff.Length >= 11 Then
                ' Field 1, the constant SaveCsv writes, is skipped; Convert.ToUInt16 with base 16
                ' accepts the 0x prefix that SaveCsv adds.
                count = Convert.ToInt16(buff(0))
                ctrlCompanyCode = Convert.ToUInt16(buff(2), 16)
                tIdMode = Convert.ToUInt16(buff(3), 16)
                ' The remaining fields convert implicitly from decimal strings; a non-numeric
                ' field throws InvalidCastException, and Finally still closes the reader.
                tIdSize = buff(4)
                Dim year As Integer = buff(5)
                Dim month As Integer = buff(6)
                Dim day As Integer = buff(7)
                Dim hour As Integer = buff(8)
                Dim min As Integer = buff(9)
                Dim sec As Integer = buff(10)
                dtLastUpdate = New DateTime(year, month, day, hour, min, sec)
            End If
            'serial
            str = fr.ReadLine
            buff = str.Split(c)
            For index As Integer = 0 To buff.Length - 1
                buff(index) = buff(index).Trim
            Next
            ' The serial is the first comma-separated field of the second line, trimmed.
            If buff.Length >= 1 Then
                serial = buff(0)
            End If
            'sep
            str = fr.ReadLine
            'items
            If count > 0 Then
                ' Reads item lines until the declared count is reached or the stream ends; lines
                ' with fewer than four fields are skipped rather than counted, so they make the
                ' count check below fail.
                While Not fr.EndOfStream AndAlso lst.Count < count
                    str = fr.ReadLine
                    item = New FelicaCustomIdItem
                    buff = str.Split(c)
                    If buff.Length >= 4 Then
                        ' Service is parsed as hex, while Block, Offset and Count convert
                        ' implicitly into Byte, so a value above 255 throws.
                        item.Service = Convert.ToUInt16(buff(0), 16)
                        item.Block = buff(1)
                        item.Offset = buff(2)
                        item.Count = buff(3)
                        lst.Add(item)
                    End If
                End While
            End If
        Finally
            fr.Close()
        End Try
        'add items
        If count <> lst.Count Then
            Throw NewFileFormatException()
        End If
        ' Slots past the loaded items are reset to new empty entries, so old items are never kept;
        ' with more than eight loaded items, only the first eight are stored.
        For index As Integer = 0 To 7
            If index < lst.Count Then
                mItems(index) = lst.Item(index)
            Else
                mItems(index) = New FelicaCustomIdItem
            End If
        Next
        'setting parameters
        mCtrlParam.SerialNumber = serial
        mCtrlParam.CtrlCompanyCode = ctrlCompanyCode
        mCtrlParam.IdMode = tIdMode
        mCtrlParam.IdSize = tIdSize
        mLastUpdate = dtLastUpdate
    End Sub
    ''' <summary>
    ''' Missing attributes keep their defaults: serial empty, company code 0, ID size 0, date now,
    ''' IdMode FelicaId.
    ''' </summary>
    Public Sub LoadXml(ByVal filename As String)
        Dim item As FelicaCustomIdItem
        Dim xmlDoc As New System.Xml.XmlDocument()
        Dim xmlAttr As System.Xml.XmlAttribute
        Dim xmlUIDs As System.Xml.XmlNode
        Dim lst As New List(Of FelicaCustomIdItem)
        Dim ctrlCompanyCode As UInt16 = 0
        Dim tIdMode As IdMode = IdMode.FelicaId
        Dim tIdSize As Byte = 0
        Dim dtLastUpdate As DateTime = Date.Now
        Dim serial As String = String.Empty
        ' With no resolver, Load does not fetch external DTDs or entities.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(filename)
        ' A bare name selected from the document node matches only a root element of that name;
        ' any other root leads to FileFormatException.
        Dim node As System.Xml.XmlNode = xmlDoc.SelectSingleNode("CylebexUserIdSetting_100")
        If node IsNot Nothing Then
            'extract attributes
            xmlAttr = node.Attributes("SerialNumber")
            If xmlAttr IsNot Nothing Then
                serial = xmlAttr.Value
            End If
            xmlAttr = node.Attributes("CompanyCode")
            If xmlAttr IsNot Nothing Then
                ' Parsed as base 16, matching the X4 text SaveXml writes.
                ctrlCompanyCode = Convert.ToUInt16(xmlAttr.Value, 16)
            End If
            xmlAttr = node.Attributes("Date")
            If xmlAttr IsNot Nothing Then
                dtLastUpdate = Convert.ToDateTime(xmlAttr.Value)
            End If
            xmlAttr = node.Attributes("IDSize")
            If xmlAttr IsNot Nothing Then
                ' Converts implicitly into Byte, so a value above 255 throws; attribute lookups
                ' are case-sensitive and use SaveXml's spellings IDSize and IdMode.
                tIdSize = xmlAttr.Value
            End If
            xmlAttr = node.Attributes("IdMode")
            If xmlAttr IsNot Nothing Then
                tIdMode = CInt(xmlAttr.Value)
            End If
            'extract Fields.
            For Each xmlUIDs In node.ChildNodes
                If xmlUIDs.Name = "UserIdSetting" AndAlso lst.Count < 8 Then
                    item = New FelicaCustomIdItem
                    xmlAttr = xmlUIDs.Attributes("Service")
                    If xmlAttr IsNot Nothing Then
                        ' Read through implicit decimal conversion, the same form SaveXml writes.
                        item.Service = xmlAttr.Value
                    End If
                    xmlAttr = xmlUIDs.Attributes("Offset")
                    If xmlAttr IsNot Nothing Then
                        item.Offset = xmlAttr.Value
                    End If
                    xmlAttr = xmlUIDs.Attributes("Block")
                    If xmlAttr IsNot Nothing Then
                        item.Block = xmlAttr.Value
                    End If
                    xmlAttr = xmlUIDs.Attributes("Count")
                    If xmlAttr IsNot Nothing Then
                        item.Count = xmlAttr.Value
                    End If
                    lst.Add(item)
                End If
            Next
            'add Fields.
            Dim i As Integer = 0
            For i = 0 To 7
                mItems(i) = lst.Item(i)
            Next
            'setting parameters
            mCtrlParam.SerialNumber = serial
            mCtrlParam.CtrlCompanyCode = ctrlCompanyCode
            mCtrlParam.IdMode = tIdMode
            mCtrlParam.IdSize = tIdSize
            mLastUpdate = dtLastUpdate
        Else
            Throw NewFileFormatException()
        End If
    End Sub
    Public Class FelicaCustomIdItemCollection
        Inherits PropSortBindingList(Of FelicaCustomIdItem)
    End Class
    ''' <summary>
    ''' Creates the eight slots that the save and load methods address as indexes 0 to 7.
    ''' </summary>
    Public Sub New()
        For index As Integer = 0 To 7
            mItems.AddNew()
        Next
    End Sub
    Private Function NewFileFormatException() As FileFormatException
        Return New FileFormatException()
    End Function
    ''' <summary>
    ''' Thrown by LoadCsv when the item count does not match and by LoadXml when the root element is
    ''' missing; the parameterless constructor supplies a fixed Japanese message saying the file
    ''' format is invalid.
    ''' </summary>
    Public Class FileFormatException
        Inherits System.Exception
        Public Sub New()
            MyBase.New("FelicaカスタムIDのファイルフォーマットが不正です。")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Class
