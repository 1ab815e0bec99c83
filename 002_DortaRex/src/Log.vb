' Keeps a controller log in memory (its items, the header values held in a CtrlParam, and a
' last-update time) and converts it to and from CSV and XML files. Each file is tagged as a system
' log or a user log, and system logs also carry charge times and voltages for each item. The
' savers read Items, CtrlParam and LastUpdate and write them out. The loaders parse a whole file
' into locals first, and they replace Items and the header values only once parsing has got
' through. Parse failures reach the caller as Log.FileFormatException.
Option Explicit On
Option Strict On

Imports System.Xml

Public Class Log
    ''' <summary>
    ''' SaveXml and LoadXml share these element and attribute names, and LoadXml looks each one up
    ''' by its exact name. Renaming one makes files saved earlier lose that value, or fail to load
    ''' if it is a root name.
    ''' </summary>
    Protected Const HeaderName As String = "CylebexLogData_100"
    Protected Const HeaderUserName As String = "CylebexUserLogData_100"
    Protected Const HeaderDate As String = "Date"
    Protected Const HeaderSerialNumber As String = "SerialNumber"
    Protected Const HeaderCompanyCode As String = "CompanyCode"
    Protected Const HeaderIdSize As String = "IDSize"
    Protected Const HeaderIdMode As String = "IdMode"
    Protected Const ParamLogData As String = "LogData"
    Protected Const ParamDateTime As String = "DateTime"
    Protected Const ParamId As String = "ID"
    Protected Const ParamKeyStatus As String = "KeyStatus"
    Protected Const ParamCardType As String = "CardType"
    Protected Const ParamType As String = "Type"
    Protected Const ParamOpenChargeTime As String = "OpenChargeTime"
    Protected Const ParamCloseChargeTime As String = "CloseChargeTime"
    Protected Const ParamOpenChargeVolt As String = "OpenChargeVolt"
    Protected Const ParamCloseChargeVolt As String = "CloseChargeVolt"
    Protected Const ParamCardReadVolt As String = "CardReadVolt"

    ''' <summary>
    ''' Items is read-only, and both loaders clear and refill this one instance, so anything bound
    ''' to it keeps the same collection across loads.
    ''' </summary>
    Public Class LogItemCollection
        Inherits PropSortBindingList(Of LogItem)
    End Class

    ''' <summary>
    ''' Holds the header values (company code, ID mode, ID size and serial number) that both savers
    ''' write and both loaders overwrite. SaveCsv also uses IdSize to shorten card IDs.
    ''' </summary>
    Private mCtrlParam As CtrlParam = New CtrlParam
    ''' <summary>
    ''' Written into the CSV header as separate date and time fields and into the XML Date
    ''' attribute, and restored by the loaders.
    ''' </summary>
    Private mLastUpdate As DateTime
    Private mItems As LogItemCollection = New LogItemCollection()
    Private mReceiveStart As DateTime
    Private mFilter As LogFilter = New LogFilter
    Private mType As LogType

    ''' <summary>
    ''' The numeric value goes into the CSV header as hex field 1, while in XML it picks the root
    ''' element name instead. Loaders reject a file whose type differs from the one requested.
    ''' </summary>
    Public Enum LogFileType As Integer
        System = 1
        User = 2
    End Enum

    Public Overridable Property Type() As LogType
        Get
            Return mType
        End Get
        Set(ByVal Value As LogType)
            mType = Value
        End Set
    End Property

    Public Overridable ReadOnly Property Filter() As LogFilter
        Get
            Return mFilter
        End Get
    End Property

    Public Overridable Property ReceiveStart() As DateTime
        Get
            Return mReceiveStart
        End Get
        Set(ByVal Value As DateTime)
            mReceiveStart = Value
        End Set
    End Property

    Public Overridable ReadOnly Property Items() As LogItemCollection
        Get
            Return mItems
        End Get
    End Property

    Public Overridable ReadOnly Property CtrlParam() As CtrlParam
        Get
            Return mCtrlParam
        End Get
    End Property

    Public Overridable Property LastUpdate() As DateTime
        Get
            Return mLastUpdate
        End Get
        Set(ByVal Value As DateTime)
            mLastUpdate = Value
        End Set
    End Property

    ''' <summary>
    ''' The loaders throw this for structural mismatches and wrap any other exception as its inner
    ''' exception, so a caller needs to catch only this type to handle a bad file.
    ''' </summary>
    Public Class FileFormatException
        Inherits FormatException

        Public Sub New()
            MyBase.New(My.Resources.StrException_LogFileException)
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
        Public Sub New(ByVal innerException As Exception)
            MyBase.New(My.Resources.StrException_LogFileException, innerException)
        End Sub
    End Class

    ''' <summary>
    ''' Writes a header line, the serial number and a separator line, then one line per item in the
    ''' layout LoadCsv parses. The file is overwritten, and it is written in the system default
    ''' encoding, which LoadCsv also reads with.
    ''' </summary>
    Public Overridable Sub SaveCsv(ByVal filename As String, Optional ByVal type As LogFileType = LogFileType.System)
        Dim sw As System.IO.StreamWriter = Nothing
        Try
            sw = New System.IO.StreamWriter(filename, False, System.Text.Encoding.Default)
            ' The header fields are the item count, then the file type and company code in hex
            ' with a 0x prefix, the ID mode, the ID size, and then the year, month, day, hour,
            ' minute and second. For example, three items of a system log with company code
            ' 0x12AB, mode 1 and size 8 start "3,0x0001,0x12AB,0x01,8," followed by the
            ' zero-padded date and time. LoadCsv needs all 11 fields.
            Dim text As String = String.Format("{0},0x{1:X4},0x{2:X4},0x{3:X2},{4},{5:D4},{6:D2},{7:D2},{8:D2},{9:D2},{10:D2}", _
            mItems.Count, CInt(type), mCtrlParam.CtrlCompanyCode, CInt(mCtrlParam.IdMode), mCtrlParam.IdSize, _
            mLastUpdate.Year, mLastUpdate.Month, mLastUpdate.Day, mLastUpdate.Hour, mLastUpdate.Minute, mLastUpdate.Second)
            sw.WriteLine(text)
            sw.WriteLine(mCtrlParam.SerialNumber)
            ' LoadCsv skips this third line without reading it, so its text can be anything, but
            ' the line must be there.
            sw.WriteLine("----------------")
            Dim i As Integer
            For i = 0 To mItems.Count - 1
                Dim logitem As LogItem = mItems(i)
                Dim idbytes() As Byte = logitem.Cardid.ToByteArray()
                Dim id As String = String.Empty
                ' Only the first IdSize bytes are written, as two uppercase hex digits each. For
                ' IdSize 8 and a 16-byte ID this gives 16 digits. An IdSize of 0 writes "00".
                If mCtrlParam.IdSize > 0 Then
                    For j As Integer = 0 To System.Math.Min(idbytes.Length, CInt(mCtrlParam.IdSize)) - 1
                        id = id & idbytes(j).ToString("X2")
                    Next
                Else
                    id = "00"
                End If
                ' System lines have 18 comma-separated fields and user lines only the first 13.
                ' LoadCsv reads the charge and voltage fields only when a line has 17 or 18
                ' fields.
                If type = LogFileType.System Then
                    ' Fields 6 to 8 are the constants 0, 3 and 0, which LoadCsv does not read. The
                    ' id is a string, and a string ignores the X2 specifier, so field 9 is "0x"
                    ' followed by the hex digits built above. LoadCsv skips those two characters
                    ' before parsing.
                    text = String.Format("{0:D4},{1:D2},{2:D2}, {3:D2},{4:D2},{5:D2}, 0x{6:X4}, 0x{7:X2}, 0x{8:X2}, 0x{9:X2}, 0x{10:X4}, {11:D2}, {12:D2}, {13:D5}, {14:D5}, {15:D5}, {16:D5}, {17:D5}", _
                    logitem.DateTime.Year, logitem.DateTime.Month, logitem.DateTime.Day, _
                    logitem.DateTime.Hour, logitem.DateTime.Minute, logitem.DateTime.Second, _
                    0, 3, 0, id, CInt(logitem.Number), CInt(logitem.CardType), CInt(logitem.KeyStatus), _
                    CInt(logitem.OpenChargeTime), CInt(logitem.CloseChargeTime), CInt(logitem.OpenChargeVolt), CInt(logitem.CloseChargeVolt), _
                    CInt(logitem.CardReadVoltage))
                Else
                    text = String.Format("{0:D4},{1:D2},{2:D2}, {3:D2},{4:D2},{5:D2}, 0x{6:X4}, 0x{7:X2}, 0x{8:X2}, 0x{9:X2}, 0x{10:X4}, {11:D2}, {12:D2}", _
                    logitem.DateTime.Year, logitem.DateTime.Month, logitem.DateTime.Day, _
                    logitem.DateTime.Hour, logitem.DateTime.Minute, logitem.DateTime.Second, _
                    0, 3, 0, id, CInt(logitem.Number), CInt(logitem.CardType), CInt(logitem.KeyStatus))
                End If
                sw.WriteLine(text)
            Next
        Catch ex As Exception
            ' Rethrows with the original stack. The Finally block still closes the writer and
            ' flushes the lines already written, so a failure can leave a partial file behind.
            Throw
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The root element name marks the file type, so LoadXml called with the other type finds
    ''' no root and fails.
    ''' </summary>
    Public Overridable Sub SaveXml(ByVal filename As String, Optional ByVal type As LogFileType = LogFileType.System)
        Dim xmlDoc As New XmlDocument()
        Dim xmlDec As XmlDeclaration
        Dim xmlRoot As XmlNode
        Dim xmlItem As XmlNode
        Dim i As Integer
        Dim xmlAttr As XmlAttribute

        Try
            ' The declaration names utf-8 as the encoding of the saved document.
            xmlDec = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing)
            xmlDoc.AppendChild(xmlDec)
            If type = LogFileType.System Then
                xmlRoot = xmlDoc.CreateElement(HeaderName)
            Else
                xmlRoot = xmlDoc.CreateElement(HeaderUserName)
            End If
            xmlAttr = xmlDoc.CreateAttribute(HeaderDate)
            ' The date is written in the current culture's long date and long time patterns, and
            ' LoadXml parses it back with Convert.ToDateTime. Reading it back therefore needs a
            ' culture that can parse that text.
            xmlAttr.Value = mLastUpdate.ToLongDateString & " " & mLastUpdate.ToLongTimeString
            xmlRoot.Attributes.Append(xmlAttr)
            xmlAttr = xmlDoc.CreateAttribute(HeaderSerialNumber)
            xmlAttr.Value = mCtrlParam.SerialNumber
            xmlRoot.Attributes.Append(xmlAttr)
            xmlAttr = xmlDoc.CreateAttribute(HeaderCompanyCode)
            ' The company code is written as four hex digits with no 0x prefix, so 0x12AB becomes
            ' "12AB". LoadXml parses it in base 16.
            xmlAttr.Value = mCtrlParam.CtrlCompanyCode.ToString("X4")
            xmlRoot.Attributes.Append(xmlAttr)
            xmlAttr = xmlDoc.CreateAttribute(HeaderIdSize)
            xmlAttr.Value = mCtrlParam.IdSize.ToString
            xmlRoot.Attributes.Append(xmlAttr)
            xmlAttr = xmlDoc.CreateAttribute(HeaderIdMode)
            xmlAttr.Value = CInt(mCtrlParam.IdMode).ToString
            xmlRoot.Attributes.Append(xmlAttr)
            xmlDoc.AppendChild(xmlRoot)

            For i = 0 To mItems.Count - 1
                Dim value As LogItem = mItems(i)
                ' Null entries in Items are skipped, so the file can hold fewer LogData elements
                ' than Items.Count. LoadXml has no count to check against.
                If value IsNot Nothing Then
                    xmlItem = xmlDoc.CreateElement(ParamLogData)
                    xmlAttr = xmlDoc.CreateAttribute(ParamDateTime)
                    xmlAttr.Value = value.DateTime.ToString
                    xmlItem.Attributes.Append(xmlAttr)
                    xmlAttr = xmlDoc.CreateAttribute(ParamId)
                    xmlAttr.Value = CStr(value.Cardid)
                    xmlItem.Attributes.Append(xmlAttr)
                    xmlAttr = xmlDoc.CreateAttribute(ParamKeyStatus)
                    xmlAttr.Value = CStr(CInt(value.KeyStatus))
                    xmlItem.Attributes.Append(xmlAttr)
                    xmlAttr = xmlDoc.CreateAttribute(ParamCardType)
                    xmlAttr.Value = CStr(CInt(value.CardType))
                    xmlItem.Attributes.Append(xmlAttr)
                    xmlAttr = xmlDoc.CreateAttribute(ParamType)
                    ' The Type attribute holds Number as four hex digits, while KeyStatus and
                    ' CardType above are decimal. LoadXml parses each with the matching base.
                    xmlAttr.Value = CInt(value.Number).ToString("X4")
                    xmlItem.Attributes.Append(xmlAttr)
                    ' The charge time and voltage attributes are written only for system logs,
                    ' matching the same check in LoadXml.
                    If type = LogFileType.System Then
                        xmlAttr = xmlDoc.CreateAttribute(ParamOpenChargeTime)
                        xmlAttr.Value = CStr(CInt(value.OpenChargeTime))
                        xmlItem.Attributes.Append(xmlAttr)
                        xmlAttr = xmlDoc.CreateAttribute(ParamCloseChargeTime)
                        xmlAttr.Value = CStr(CInt(value.CloseChargeTime))
                        xmlItem.Attributes.Append(xmlAttr)
                        xmlAttr = xmlDoc.CreateAttribute(ParamOpenChargeVolt)
                        xmlAttr.Value = CStr(CInt(value.OpenChargeVolt))
                        xmlItem.Attributes.Append(xmlAttr)
                        xmlAttr = xmlDoc.CreateAttribute(ParamCloseChargeVolt)
                        xmlAttr.Value = CStr(CInt(value.CloseChargeVolt))
                        xmlItem.Attributes.Append(xmlAttr)
                        xmlAttr = xmlDoc.CreateAttribute(ParamCardReadVolt)
                        xmlAttr.Value = CStr(CInt(value.CardReadVoltage))
                        xmlItem.Attributes.Append(xmlAttr)
                    End If
                    xmlRoot.AppendChild(xmlItem)
                End If
            Next

            xmlDoc.Save(filename)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Parses the header, the serial number line and the item lines into locals. Items and the
    ''' CtrlParam header values are replaced only after the whole file has been read and its item
    ''' count matches the header. A failure while reading leaves the current log unchanged and
    ''' reaches the caller as FileFormatException.
    ''' </summary>
    Public Overridable Sub LoadCsv(ByVal filename As String, Optional ByVal type As LogFileType = LogFileType.System)
        Dim readCount As Integer
        Dim sr As System.IO.StreamReader = Nothing
        Dim fields As String()
        Dim LogCount As Integer = 0
        Dim CtrlCompanyCode As UInt16 = 0
        ' These defaults matter only when the header has fewer than 11 fields. In that case _type
        ' stays 0, which matches neither file type, so the type check below throws. They therefore
        ' never reach the stored state.
        Dim IdMode As IdMode = DortaRex.IdMode.FelicaId
        Dim IdSize As Integer = 0
        Dim LastUpdate As DateTime = Date.Now
        Dim SerialNumber As String = String.Empty
        Dim d As Char() = New Char(0) {}
        d(0) = ","c
        Dim tmp As String
        Dim _type As LogFileType

        Dim _items As New List(Of LogItem)

        Try
            sr = New System.IO.StreamReader(filename, System.Text.Encoding.Default)

            ' ReadLine returns Nothing at the end of the stream, so an empty or truncated file
            ' fails on Split, and the final Catch wraps that error into FileFormatException.
            tmp = sr.ReadLine()
            fields = tmp.Split(d)
            Dim i As Integer
            For i = 0 To fields.Length - 1
                fields(i) = fields(i).Trim
            Next
            If fields.Length >= 11 Then
                LogCount = CInt(fields(0))
                ' Convert with base 16 accepts the 0x prefix that SaveCsv writes, so "0x0001"
                ' parses to 1, which is System.
                _type = CType(Convert.ToUInt16(fields(1), 16), LogFileType)
                CtrlCompanyCode = Convert.ToUInt16(fields(2), 16)
                IdMode = CType(Convert.ToInt32(fields(3), 16), IdMode)
                IdSize = Convert.ToInt32(fields(4))
                Dim baseyear As Integer = CInt(fields(5))
                Dim basemonth As Integer = CInt(fields(6))
                Dim basedate As Integer = CInt(fields(7))
                Dim basehour As Integer = CInt(fields(8))
                Dim basemin As Integer = CInt(fields(9))
                Dim basesec As Integer = CInt(fields(10))
                LastUpdate = New DateTime(baseyear, basemonth, basedate, basehour, basemin, basesec)
            End If
            ' A file saved as the other type, or with an unrecognised type value, is rejected here
            ' before any item is read.
            If type <> _type Then
                Throw New Log.FileFormatException()
            End If

            tmp = sr.ReadLine()
            fields = tmp.Split(d)
            Dim j As Integer
            For j = 0 To fields.Length - 1
                fields(j) = fields(j).Trim
            Next
            If fields.Length >= 1 Then
                SerialNumber = fields(0)
            End If

            ' The separator line is read and thrown away without checking its content.
            tmp = sr.ReadLine()
            ' A sixteen-byte buffer, refilled for each item. Bytes that the line does not supply
            ' are set to 0.
            Dim v(15) As Byte
            _items.Clear()
            ' Stops at the header count even if more lines follow, or earlier at the end of the
            ' file. Either way, readCount counts lines, not items.
            While Not sr.EndOfStream AndAlso readCount < LogCount
                tmp = sr.ReadLine()
                fields = tmp.Split(d)
                ' A line with fewer than 13 fields is counted but not added. Such a line, or a
                ' file that ends early, leaves _items short, and the count check below then
                ' rejects the file.
                If fields.Length >= 13 Then
                    For j = 0 To fields.Length - 1
                        fields(j) = fields(j).Trim
                    Next
                    Dim tmplogitem As New LogItem()
                    tmplogitem.DateTime = New Date( _
                    CInt(fields(0)), _
                    CInt(fields(1)), _
                    CInt(fields(2)), _
                    CInt(fields(3)), _
                    CInt(fields(4)), _
                    CInt(fields(5)))

                    ' Byte j comes from the two characters at offset 2j+2, after the 0x prefix,
                    ' and is read only if the field is long enough. For "0xA1B2" (length 6), j=0
                    ' needs length 4 and gives 0xA1, and j=1 needs length 6 and gives 0xB2. j=2
                    ' needs length 8, so it and every later byte are set to 0.
                    For j = 0 To v.Length - 1
                        If fields(9).Length >= (j * 2 + 4) Then
                            v(j) = Convert.ToByte(fields(9).Substring((j * 2) + 2, 2), 16)
                        Else
                            v(j) = 0
                        End If
                    Next
                    tmplogitem.Cardid = New Cardid(v)
                    ' Number is hex with a 0x prefix, while CardType and KeyStatus are decimal.
                    tmplogitem.Number = CType(Convert.ToInt32(fields(10), 16), LogNumber)
                    tmplogitem.CardType = CType(CInt(fields(11)), LogCardType)
                    tmplogitem.KeyStatus = CType(CInt(fields(12)), KeyStatus)
                    ' A 17-field line sets the four charge values and leaves CardReadVoltage at 0.
                    ' A 13-field user line leaves all five at 0.
                    If fields.Length >= 17 Then
                        tmplogitem.OpenChargeTime = CUShort(fields(13))
                        tmplogitem.CloseChargeTime = CUShort(fields(14))
                        tmplogitem.OpenChargeVolt = CUShort(fields(15))
                        tmplogitem.CloseChargeVolt = CUShort(fields(16))
                    End If
                    If fields.Length >= 18 Then
                        tmplogitem.CardReadVoltage = CUShort(fields(17))
                    End If
                    _items.Add(tmplogitem)
                End If
                readCount += 1
            End While
            If LogCount <> _items.Count Then
                Throw New Log.FileFormatException()
            End If

        Catch fe As Log.FileFormatException
            Throw
        Catch ex As Exception
            ' Wraps parse and I/O errors, such as a bad number, an invalid date or a missing file,
            ' so callers see one exception type. The original error is kept as the inner
            ' exception.
            Throw New Log.FileFormatException(ex)
        Finally
            If sr IsNot Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try
        ' Reached only when no exception escaped the Try, so only a fully parsed file replaces the
        ' current items and header values.
        mItems.Clear()
        For j As Integer = 0 To _items.Count - 1
            mItems.Add(_items(j))
        Next
        mCtrlParam.CtrlCompanyCode = CtrlCompanyCode
        mCtrlParam.IdMode = IdMode
        mCtrlParam.IdSize = CByte(IdSize)
        mLastUpdate = LastUpdate
        mCtrlParam.SerialNumber = SerialNumber
    End Sub
    ''' <summary>
    ''' Follows the same commit-on-success rule as LoadCsv. Missing attributes keep their
    ''' defaults: LastUpdate becomes the current time, and IdMode becomes FelicaId.
    ''' </summary>
    Public Overridable Sub LoadXml(ByVal filename As String, Optional ByVal type As LogFileType = LogFileType.System)
        Dim xmlDoc As New XmlDocument()
        Dim i As Integer

        Dim CtrlCompanyCode As UInt16 = 0
        Dim IdMode As IdMode = DortaRex.IdMode.FelicaId
        Dim IdSize As Byte = 0
        Dim _items As New List(Of LogItem)
        Dim LastUpdate As DateTime = Date.Now
        Dim SerialNumber As String = String.Empty

        Dim xmlAttr As System.Xml.XmlAttribute
        Try

            ' With no resolver, Load does not fetch external resources, such as DTDs, that the
            ' file refers to.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(filename)
            Dim xmlRoot As XmlNode
            ' SelectSingleNode with a bare name matches the document element only if it has that
            ' name, so a file saved as the other type gives Nothing here.
            If type = LogFileType.System Then
                xmlRoot = xmlDoc.SelectSingleNode(HeaderName)
            Else
                xmlRoot = xmlDoc.SelectSingleNode(HeaderUserName)
            End If
            If xmlRoot Is Nothing Then
                Throw New Log.FileFormatException()
            Else
                ' Each header attribute is optional, and a missing one keeps the local default set
                ' above.
                xmlAttr = xmlRoot.Attributes(HeaderSerialNumber)
                If xmlAttr IsNot Nothing Then
                    SerialNumber = xmlAttr.Value
                End If
                xmlAttr = xmlRoot.Attributes(HeaderCompanyCode)
                If xmlAttr IsNot Nothing Then
                    CtrlCompanyCode = Convert.ToUInt16(xmlAttr.Value, 16)
                End If
                xmlAttr = xmlRoot.Attributes(HeaderDate)
                If xmlAttr IsNot Nothing Then
                    LastUpdate = Convert.ToDateTime(xmlAttr.Value)
                End If
                xmlAttr = xmlRoot.Attributes(HeaderIdSize)
                If xmlAttr IsNot Nothing Then
                    IdSize = CByte(xmlAttr.Value)
                End If
                xmlAttr = xmlRoot.Attributes(HeaderIdMode)
                If xmlAttr IsNot Nothing Then
                    ' SaveXml stores the mode as its decimal integer value.
                    IdMode = CType(CInt(xmlAttr.Value), IdMode)
                End If
            End If

            Dim tmplogitem As LogItem
            ' Only LogData children become items, and other nodes are ignored. There is no item
            ' count to check, so an empty root loads as an empty log.
            For Each itemnode As XmlNode In xmlRoot.ChildNodes
                If itemnode.Name = ParamLogData Then
                    tmplogitem = New LogItem()

                    xmlAttr = itemnode.Attributes(ParamDateTime)
                    If xmlAttr IsNot Nothing Then
                        ' CDate parses the text that SaveXml wrote with DateTime.ToString, which
                        ' depends on the current culture in the same way as the header date.
                        tmplogitem.DateTime = CDate(xmlAttr.Value)
                    End If
                    xmlAttr = itemnode.Attributes(ParamId)
                    If xmlAttr IsNot Nothing Then
                        tmplogitem.Cardid = New Cardid(xmlAttr.Value)
                    End If
                    xmlAttr = itemnode.Attributes(ParamKeyStatus)
                    If xmlAttr IsNot Nothing Then
                        tmplogitem.KeyStatus = CType(CInt(xmlAttr.Value), KeyStatus)
                    End If
                    xmlAttr = itemnode.Attributes(ParamCardType)
                    If xmlAttr IsNot Nothing Then
                        tmplogitem.CardType = CType(CInt(xmlAttr.Value), LogCardType)
                    End If
                    xmlAttr = itemnode.Attributes(ParamType)
                    If xmlAttr IsNot Nothing Then
                        ' The Type attribute holds Number as four hex digits with no prefix.
                        tmplogitem.Number = CType(Convert.ToInt16(xmlAttr.Value, 16), LogNumber)
                    End If
                    ' The charge attributes are read only for system logs. In a user log they stay
                    ' 0 even if the file contains them.
                    If type = LogFileType.System Then
                        xmlAttr = itemnode.Attributes(ParamOpenChargeTime)
                        If xmlAttr IsNot Nothing Then
                            tmplogitem.OpenChargeTime = CUShort(xmlAttr.Value)
                        End If
                        xmlAttr = itemnode.Attributes(ParamCloseChargeTime)
                        If xmlAttr IsNot Nothing Then
                            tmplogitem.CloseChargeTime = CUShort(xmlAttr.Value)
                        End If
                        xmlAttr = itemnode.Attributes(ParamOpenChargeVolt)
                        If xmlAttr IsNot Nothing Then
                            tmplogitem.OpenChargeVolt = CUShort(xmlAttr.Value)
                        End If
                        xmlAttr = itemnode.Attributes(ParamCloseChargeVolt)
                        If xmlAttr IsNot Nothing Then
                            tmplogitem.CloseChargeVolt = CUShort(xmlAttr.Value)
                        End If
                        xmlAttr = itemnode.Attributes(ParamCardReadVolt)
                        If xmlAttr IsNot Nothing Then
                            tmplogitem.CardReadVoltage = CUShort(xmlAttr.Value)
                        End If
                    End If
                    _items.Add(tmplogitem)
                End If
            Next

            ' Refills the same Items instance rather than assigning a new collection.
            mItems.Clear()
            For i = 0 To _items.Count - 1
                mItems.Add(_items(i))
            Next
            mCtrlParam.CtrlCompanyCode = CtrlCompanyCode
            mCtrlParam.IdMode = IdMode
            mCtrlParam.IdSize = IdSize
            mCtrlParam.SerialNumber = SerialNumber
            mLastUpdate = LastUpdate
        Catch fe As Log.FileFormatException
            Throw
        Catch ex As Exception
            Throw New Log.FileFormatException(ex)
        End Try
    End Sub
End Class
