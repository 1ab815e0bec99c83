Imports System.ComponentModel
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports DortaRex

''' <summary>
''' Checks DortaRex's data classes saving and loading back as CSV and XML, the bytes of a built
''' command, and the property-grid editor, converters and sortable binding list. Each test's
''' temporary files are deleted in Dispose.
''' </summary>
Public Class DortaRexTests
    Implements IDisposable

    ''' <summary>
    ''' Paths handed out by TempFile; xUnit builds a new instance per test, so the list holds only
    ''' that test's files.
    ''' </summary>
    Private ReadOnly files As New List(Of String)
    ''' <summary>
    ''' Used as LastUpdate and as a log time, then compared for equality after loading in
    ''' AssertHeader and LogSavesAndLoadsBack.
    ''' </summary>
    Private ReadOnly stamp As New DateTime(2024, 3, 5, 6, 7, 8)

    Private Function TempFile() As String
        ' GetTempFileName creates an empty file, which the save then overwrites.
        Dim f As String = Path.GetTempFileName()
        files.Add(f)
        Return f
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' File.Delete does not throw for a path that is already gone.
        For Each f In files
            File.Delete(f)
        Next
    End Sub

    ''' <summary>
    ''' Pads the given bytes to the 16-byte buffer given to Cardid: Id(1,2,3) yields 01 02 03 and
    ''' thirteen zero bytes; more than 16 bytes makes CopyTo throw.
    ''' </summary>
    Private Shared Function Id(ParamArray b() As Byte) As Cardid
        Dim buf(15) As Byte
        b.CopyTo(buf, 0)
        Return New Cardid(buf)
    End Function

    ' --- data files: save, load back into a fresh object, compare ---

    ''' <summary>The header a file was loaded with: company code, ID size, serial number "SN01" and the stamp as last update.</summary>
    Private Sub AssertHeader(ByVal p As CtrlParam, ByVal lastUpdate As Date, ByVal company As UShort, ByVal idSize As Byte)
        Assert.Equal(company, p.CtrlCompanyCode)
        Assert.Equal(idSize, p.IdSize)
        Assert.Equal("SN01", p.SerialNumber)
        ' The stamp is compared with the last update read from the file, which is kept apart from
        ' the control parameters.
        Assert.Equal(stamp, lastUpdate)
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub CtrlParamSavesAndLoadsBack(xml As Boolean)
        Dim file As String = TempFile()
        Dim p As New CtrlParam With {.KeyOpenTime = 7000, .DoorOpenAlarmTime = 12000, .DoorCloseWaitTime = 2500,
            .BuzzerTone = 10, .BuzzVolume = 3, .IdMode = IdMode.FelicaCustomId, .RecordLogType = LogType.Card Or LogType.Door,
            .SolenoidErrorVolt = 1500, .LedBrightRed = 5, .CardReadErrorVolt = 1200, .LedBlink = 300}
        If xml Then p.SaveXml(file) Else p.SaveCsv(file)
        Dim q As New CtrlParam
        If xml Then q.LoadXml(file) Else q.LoadCsv(file)
        ' Each named property is read through TypeDescriptor on both objects; a misspelled name
        ' yields Nothing and a NullReferenceException, and only these eleven set properties are
        ' compared.
        For Each name In {"KeyOpenTime", "DoorOpenAlarmTime", "DoorCloseWaitTime", "BuzzerTone", "BuzzVolume", "IdMode",
                          "RecordLogType", "SolenoidErrorVolt", "LedBrightRed", "CardReadErrorVolt", "LedBlink"}
            Dim pd = TypeDescriptor.GetProperties(p)(name)
            Assert.Equal(pd.GetValue(p), pd.GetValue(q))
        Next
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub UserIdSavesAndLoadsBackWithoutDuplicates(xml As Boolean)
        Dim file As String = TempFile()
        Dim u As New UserId With {.LastUpdate = stamp}
        u.CtrlParam.CtrlCompanyCode = &H12AB
        u.CtrlParam.IdMode = IdMode.MifareCustomId
        u.CtrlParam.IdSize = 16
        u.CtrlParam.SerialNumber = "SN01"
        u.Items.Add(New UserIdItem(Id(1, 2, 3, 4, 5, 6, 7, 8), IdMode.FelicaId, 8))
        u.Items.Add(New UserIdItem(Id(&HA0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, &HFF), IdMode.MifareCustomId, 16))
        ' The third item repeats the first in bytes, mode and size, and the loaded list has two
        ' items: the repeat is dropped while the first two stay in order.
        u.Items.Add(New UserIdItem(Id(1, 2, 3, 4, 5, 6, 7, 8), IdMode.FelicaId, 8))
        If xml Then u.SaveXml(file) Else u.SaveCsv(file)
        Dim v As New UserId
        If xml Then v.LoadXml(file) Else v.LoadCsv(file)
        Assert.Equal(2, v.Items.Count)
        For i = 0 To 1
            ' Equal is UserIdItem's own comparison method, called on each pair in turn.
            Assert.True(u.Items(i).Equal(v.Items(i)))
        Next
        ' The header keeps MifareCustomId although the first item was added with FelicaId.
        Assert.Equal(IdMode.MifareCustomId, v.CtrlParam.IdMode)
        AssertHeader(v.CtrlParam, v.LastUpdate, &H12AB, 16)
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub LogSavesAndLoadsBack(xml As Boolean)
        Dim file As String = TempFile()
        Dim lg As New Log With {.LastUpdate = stamp}
        lg.CtrlParam.CtrlCompanyCode = &H12AB
        lg.CtrlParam.IdSize = 16
        lg.CtrlParam.IdMode = IdMode.MifareCustomId
        lg.CtrlParam.SerialNumber = "SN01"
        lg.Items.Add(New LogItem With {.DateTime = stamp, .Cardid = Id(&HA0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, &HFF),
            .Number = LogNumber.KeyOpen, .CardType = LogCardType.User, .KeyStatus = KeyStatus.Open, .OpenChargeTime = 100,
            .CloseChargeTime = 200, .OpenChargeVolt = 1500, .CloseChargeVolt = 1600, .CardReadVoltage = 1300})
        If xml Then lg.SaveXml(file) Else lg.SaveCsv(file)
        Dim m As New Log
        If xml Then m.LoadXml(file) Else m.LoadCsv(file)
        Dim a As LogItem = lg.Items(0).Clone(), b As LogItem = m.Items(0)
        Assert.Equal(1, m.Items.Count)
        Assert.Equal(New Object() {a.DateTime, a.Cardid, a.Number, a.CardType, a.KeyStatus, a.OpenChargeTime, a.CloseChargeTime,
            a.OpenChargeVolt, a.CloseChargeVolt, a.CardReadVoltage},
            New Object() {b.DateTime, b.Cardid, b.Number, b.CardType, b.KeyStatus, b.OpenChargeTime, b.CloseChargeTime,
            b.OpenChargeVolt, b.CloseChargeVolt, b.CardReadVoltage})
        Assert.Equal(IdMode.MifareCustomId, m.CtrlParam.IdMode)
        AssertHeader(m.CtrlParam, m.LastUpdate, &H12AB, 16)
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub FelicaCustomIdSavesAndLoadsBack(xml As Boolean)
        Dim file As String = TempFile()
        Dim f As New FelicaCustomId With {.LastUpdate = stamp}
        f.CtrlParam.CtrlCompanyCode = &HAB
        f.CtrlParam.IdSize = 12
        f.CtrlParam.IdMode = IdMode.FelicaCustomId
        f.CtrlParam.SerialNumber = "SN01"
        ' Only slots 0 and 7 are filled, and only those two are compared after loading.
        f.Items(0) = New FelicaCustomIdItem With {.Service = &H1A8B, .Block = 2, .Offset = 3, .Count = 8}
        f.Items(7) = New FelicaCustomIdItem With {.Service = &HFCB, .Block = 1, .Offset = 5, .Count = 4}
        If xml Then f.SaveXml(file) Else f.SaveCsv(file)
        Dim g As New FelicaCustomId
        If xml Then g.LoadXml(file) Else g.LoadCsv(file)
        For Each i In {0, 7}
            Assert.Equal({f.Items(i).Service, f.Items(i).Block, f.Items(i).Offset, f.Items(i).Count},
                         {g.Items(i).Service, g.Items(i).Block, g.Items(i).Offset, g.Items(i).Count})
        Next
        Assert.Equal(IdMode.FelicaCustomId, g.CtrlParam.IdMode)
        AssertHeader(g.CtrlParam, g.LastUpdate, &HAB, 12)
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub MifareCustomIdSavesAndLoadsBack(xml As Boolean)
        Dim file As String = TempFile()
        Dim f As New MifareCustomId With {.LastUpdate = stamp}
        f.CtrlParam.CtrlCompanyCode = &HAB
        f.CtrlParam.IdSize = 6
        f.CtrlParam.IdMode = IdMode.MifareCustomId
        f.CtrlParam.SerialNumber = "SN01"
        f.Items(2) = New MifareCustomIdItem(MifareAuthMode.KeyB, 4, 1, 6, {1, 2, 3, 4, 5, &HFF})
        ' The six key bytes read back as colon-separated upper-case hex.
        Assert.Equal(New MifareKey("01:02:03:04:05:FF"), f.Items(2).AuthKey)
        If xml Then f.SaveXml(file) Else f.SaveCsv(file)
        Dim g As New MifareCustomId
        If xml Then g.LoadXml(file) Else g.LoadCsv(file)
        Dim a = f.Items(2), b = g.Items(2)
        Assert.Equal(New Object() {a.Block, a.Offset, a.Count, a.AuthMode, a.AuthKey},
                     New Object() {b.Block, b.Offset, b.Count, b.AuthMode, b.AuthKey})
        Assert.Equal(IdMode.MifareCustomId, g.CtrlParam.IdMode)
        AssertHeader(g.CtrlParam, g.LastUpdate, &HAB, 6)
    End Sub

    <Fact>
    Public Sub WrongFormatFilesGiveTheirFileFormatException()
        Dim sysLog As String = TempFile()
        ' An empty Log saved as CSV serves as the system log file for the three loaders below.
        Call New Log().SaveCsv(sysLog)
        ' Asking LoadCsv for a user log rejects the system log with Log's own nested exception and
        ' message.
        Dim e1 = Assert.Throws(Of Log.FileFormatException)(Sub() Call New Log().LoadCsv(sysLog, Log.LogFileType.User))
        Assert.Equal("ログファイルの形式が正しくありません。", e1.Message)
        ' Reading the CSV as XML throws UserId's nested exception, with its own message.
        Dim e2 = Assert.Throws(Of UserId.FileFormatException)(Sub() Call New UserId().LoadXml(sysLog))
        Assert.Equal("ユーザーIDファイルの形式が正しくありません。", e2.Message)
        ' A system log's header carries the same file type as a parameter file, but not its header line.
        Assert.Throws(Of CtrlParam.FileFormatException)(Sub() Call New CtrlParam().LoadCsv(sysLog))
    End Sub

    <Fact>
    Public Sub CommandBytesLeaveUnsetFieldsZero()
        ' A freed block full of FF is what the next allocation of its size most likely gets.
        Dim junk As IntPtr = Marshal.AllocHGlobal(34)
        Marshal.Copy(Enumerable.Repeat(CByte(&HFF), 34).ToArray(), 0, junk, 34)
        Marshal.FreeHGlobal(junk)
        ' The same command is built twice from Id(1,2,3), ID size 16 and FelicaId.
        Dim make = Function() SecCommandBuilder.GetBytes(SecCommandBuilder.CreateUserSetUserId(Id(1, 2, 3), 16, IdMode.FelicaId).Command)
        Dim a = make()
        Assert.Equal(a, make())
        ' New Byte(13) has 14 elements, so the output is 34 bytes and from offset 20 on it is all
        ' zero in both builds, none of it taken from the freed FF block.
        Assert.Equal(New Byte(13) {}, a.Skip(20).ToArray())
    End Sub

    ' --- property grid / binding helpers ---

    ''' <summary>Shows the editor's drop-down in a form and ticks システム and 扉 as a click does; no Leave is raised, as under Mono.</summary>
    Private Class TickingEditorService
        Implements IWindowsFormsEditorService, IServiceProvider
        ''' <summary>
        ''' Returns itself for every requested type, so the editor's lookup of
        ''' IWindowsFormsEditorService finds this class.
        ''' </summary>
        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return Me
        End Function
        Public Sub DropDownControl(control As Control) Implements IWindowsFormsEditorService.DropDownControl
            ' Showing the form creates its child controls so Find can reach them by name;
            ' disposing the form disposes the editor's control with it.
            Using f As New Form
                f.Controls.Add(control)
                f.Show()
                For Each name In {"CheckLogSystem", "CheckLogDoor"}
                    ' OnClick is looked up on Control but invoked virtually, so the found
                    ' control's own override runs as a real click would; Find(...)(0) throws if a
                    ' name is absent.
                    GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control.Controls.Find(name, True)(0), {EventArgs.Empty})
                Next
            End Using
        End Sub
        ''' <summary>
        ''' Nothing to close: the hosting form is gone once DropDownControl returns.
        ''' </summary>
        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
        End Sub
        ''' <summary>
        ''' The editor is expected to use only the drop-down, never a dialog.
        ''' </summary>
        Public Function ShowDialog(dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            Throw New NotSupportedException()
        End Function
    End Class

    <Fact>
    Public Sub LogTypeEditorKeepsTheTickedBoxes()
        ' Card and Key go in, System and Door are ticked, and all four come out.
        Assert.Equal(LogType.System Or LogType.Card Or LogType.Key Or LogType.Door,
                     New LogTypeEditor().EditValue(Nothing, New TickingEditorService(), LogType.Card Or LogType.Key))
    End Sub

    <Fact>
    Public Sub EnumDisplayNameConverterShowsAndParsesDisplayNames()
        Dim c = TypeDescriptor.GetConverter(GetType(LogType))
        ' Combined flags become their display names joined by ", "; None has a display name of its
        ' own.
        Assert.Equal("システム, カード", c.ConvertToString(LogType.System Or LogType.Card))
        Assert.Equal("未定義", c.ConvertToString(LogType.None))
        ' Parsing takes a single display name back to its member.
        Assert.Equal(LogType.Key, c.ConvertFromString("鍵"))
        Assert.Equal("Mifare カスタムID", TypeDescriptor.GetConverter(GetType(IdMode)).ConvertToString(IdMode.MifareCustomId))
        ' A composite member (All) is listed only when all its bits are set.
        Assert.Equal("Class", New EnumDisplayNameConverter(GetType(AttributeTargets)).ConvertToString(AttributeTargets.Class))
    End Sub

    <Fact>
    Public Sub PropSortBindingListSortsByPropertyBothWays()
        Dim lg As New Log
        For Each b As Byte In {&H10, &H80, &H1}
            lg.Items.Add(New LogItem With {.Cardid = Id(b), .Number = CType(&H1000 + b, LogNumber)})
        Next
        Dim bl As IBindingList = lg.Items
        ' ApplySort is reached through IBindingList; descending by Cardid gives first bytes 80,
        ' 10, 01, so 0x80 ranks above 0x10.
        bl.ApplySort(TypeDescriptor.GetProperties(GetType(LogItem))("Cardid"), ListSortDirection.Descending)
        Assert.Equal({&H80, &H10, &H1}, lg.Items.Select(Function(i) CInt(i.Cardid.ToByteArray()(0))))
        ' Numbers 0x1001, 0x1010 and 0x1080 ascending give first bytes 01, 10, 80.
        bl.ApplySort(TypeDescriptor.GetProperties(GetType(LogItem))("Number"), ListSortDirection.Ascending)
        Assert.Equal({&H1, &H10, &H80}, lg.Items.Select(Function(i) CInt(i.Cardid.ToByteArray()(0))))
        ' An unset (Nothing) text sorts first.
        Dim texts As New PropSortBindingList(Of Tuple(Of String))({Tuple.Create("b"), Tuple.Create(Of String)(Nothing), Tuple.Create("a")})
        bl = texts
        bl.ApplySort(TypeDescriptor.GetProperties(GetType(Tuple(Of String)))("Item1"), ListSortDirection.Ascending)
        Assert.Equal({Nothing, "a", "b"}, texts.Select(Function(t) t.Item1))
    End Sub

    <Fact>
    Public Sub HexConvertersFollowTheirRules()
        Dim props = TypeDescriptor.GetProperties(GetType(CtrlParam))
        Dim sys = props("SysCode").Converter, bios = props("BiosVersion").Converter
        ' SysCode text is four upper-case hex digits, zero-padded: 18 is 0x12, shown "0012";
        ' parsing accepts a "0x" prefix.
        Assert.Equal("0012", sys.ConvertToString(CUShort(18)))
        Assert.Equal(CUShort(&H1A2B), sys.ConvertFromString("0x1A2B"))
        ' BiosVersion uses eight digits, and "FFFFFFFF" parses to UInteger.MaxValue.
        Assert.Equal("00001234", bios.ConvertToString(CUInt(&H1234)))
        Assert.Equal(UInteger.MaxValue, bios.ConvertFromString("FFFFFFFF"))
        Dim svc = TypeDescriptor.GetProperties(GetType(FelicaCustomIdItem))("Service").Converter
        ' Service text is hex without a prefix: 4660 is 0x1234.
        Assert.Equal("1234", svc.ConvertToString(CUShort(4660)))
        ' Hex "10000" is 65536, one past UShort's range, so parsing throws.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() svc.ConvertFromString("10000"))
        Dim key = TypeDescriptor.GetProperties(GetType(MifareCustomIdItem))("AuthKey").Converter
        ' Each colon-separated field is hex: "1" gives 01, "a" gives 0A, the unparsable "zz" gives
        ' 00, and the missing fourth to sixth bytes are 00.
        Dim k As MifareKey = key.ConvertFromString("1:a:zz")
        Assert.Equal(New Byte() {1, 10, 0, 0, 0, 0}, k.ToByteArray())
        ' Formats back as six two-digit upper-case fields joined by colons.
        Assert.Equal("01:0A:00:00:00:00", key.ConvertToString(k))
    End Sub

End Class
