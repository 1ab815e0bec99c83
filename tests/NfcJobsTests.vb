Imports System.Reflection
Imports System.Windows.Forms
Imports SecureStorage

''' <summary>
''' The NFC card reader jobs through frmMain's buttons, with the reader stand-in holding the card FELICA_CARD names.
''' </summary>
Public Class NfcJobsTests
    Inherits AppFolderTest
    Implements IDisposable

    Private Const IDm As String = "0123456789ABCDEF", PMm As String = "0120220427674EFF"
    Private mMain As frmMain

    Public Sub New()
        iAuth = 0
        tSysInfo.DataType = 0
        tSysInfo.SSFCFlg = 0
        ' What subGetSystemInfo sets from the shipped ini and the FelsLib.ini default.
        tSSFCInfo.Initialize()
        tSSFCInfo.SystemCode = {&H0, &H11}
        tSSFCInfo.ServiceCode = {&HB, &HFC}
        serviceCode_For_ReadFelica = {&H9, &H13}
        mMain = New frmMain
        mMain.Show()
    End Sub

    ''' <summary>Clicks the button with the card in the reader; each message box it shows is answered OK, and their texts returned.</summary>
    Private Function Click(ByVal button As Button, ByVal card As String) As List(Of String)
        Environment.SetEnvironmentVariable("FELICA_CARD", card)
        Dim texts As New List(Of String)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                           f.DialogResult = DialogResult.OK
                                           Exit For
                                       End If
                                   Next
                               End Sub
            t.Start()
            button.PerformClick()
        End Using
        Return texts
    End Function

    Private Function Query(ByVal sql As String) As String
        Dim p = Process.Start(New ProcessStartInfo("sqlite3", """" & mDir & "SecureStorage.mdb"" """ & sql & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim s = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return s.Trim()
    End Function

    <Fact>
    Public Sub ReadPasoriPutsTheCardsIDmIntoTheRowAndSaveStoresIt()
        mMain.tabControl.SelectedIndex = 1
        mMain.dgv_UI.CurrentCell = mMain.dgv_UI(1, 0)
        Assert.Empty(Click(mMain.btnReadPasori_UI, IDm & "," & PMm))
        Assert.Equal(IDm, mMain.dgv_UI(1, 0).Value)
        Assert.Equal({"ユーザー情報を更新しますか？", "ユーザー情報を更新しました。"}, Click(mMain.btnUPD_UI, Nothing))
        Assert.Equal(IDm, Query("SELECT IDM FROM USERS"))
    End Sub

    ' A log-collection card: block 0 the header (2 records, file type 0x0001, company 0x12AB, ID mode 0, ID size 8,
    ' 2024/1/2 3:04:06), block 1 the serial number, block 2 unused, blocks 3 and 4 the records (date, category, status, number, IDm).
    Private Const LogCard As String = "0102030405060708," & PMm & ",02000100AB1200000000000883182230,534E3030303120202020202020202020," &
        "00000000000000000000000000000000,83182230000001010123456789ABCDEF,A018223000000202" & IDm

    <Fact>
    Public Sub GetHistFromCardImportsTheCardsLogForTheDoor()
        Sql("INSERT INTO DOORS (DOORNO, DOORTYPE, NOTES) VALUES (3, 0, '正面'); INSERT INTO USERS (IDM, EMPNM, VALIDFLG, CERTFLG) VALUES ('" & IDm & "', '山田', 0, 0)")
        mMain.Dispose()
        mMain = New frmMain
        mMain.Show()
        mMain.cmbDoorNo_HI.SelectedIndex = 1
        Dim texts = Click(mMain.btnGetHistFromCard_HI, LogCard)
        Assert.Single(texts)
        Assert.StartsWith("扉番号:　　　　　　[3：正面]", texts(0))
        Assert.Equal("2024/01/02 03:04:06|開錠|" & IDm & "|3|山田|0000|1" & vbLf & "2024/01/02 03:05:00|施錠|" & IDm & "|3|山田|0000|1",
                     Query("SELECT HISTTIME, STATUS, IDM, DOORNO, EMPNM, CARDCATEGORY, LATESTFLG FROM OPENHISTWORK ORDER BY HISTTIME"))
        Assert.Equal(2, mMain.dgv_HI.RowCount)
        Assert.Equal({"山田", "施錠"}, {mMain.dgv_HI(4, 1).Value, mMain.dgv_HI(5, 1).Value})
        Assert.Empty(Directory.GetFiles(mDir & "3"))
    End Sub

    Public Shadows Sub Dispose() Implements IDisposable.Dispose
        mMain.Dispose()
        MyBase.Dispose()
    End Sub

End Class
