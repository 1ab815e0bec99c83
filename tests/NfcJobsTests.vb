Imports System.Windows.Forms
Imports SecureStorage

''' <summary>
''' The NFC card reader jobs through frmMain's buttons, with the reader stand-in holding the card FELICA_CARD names.
''' </summary>
Public Class NfcJobsTests
    Inherits AppFolderTest

    Private Const IDm As String = "0123456789ABCDEF", PMm As String = "0120220427674EFF"
    ' A log-collection card up to its header's ID mode (block 0: 2 records, file type 0x0001, company 0x12AB), then
    ' ID size 8 and the date 2024/1/2 3:04:06, block 1 the serial number, block 2 unused; the records follow from block 3.
    Private Const LogCard As String = "0102030405060708," & PMm & ",02000100AB1200000000"
    Private Const LogCardRest As String = "0883182230,534E3030303120202020202020202020,00000000000000000000000000000000,"
    ' Records in IDm mode: one block each (date, category, status, number, IDm).
    Private Const IDmRecords As String = "83182230000001010123456789ABCDEF,A018223000000202" & IDm
    Private mMain As frmMain

    Public Sub New()
        ' What subGetSystemInfo sets from the shipped ini and the FelsLib.ini default.
        tSSFCInfo.Initialize()
        tSSFCInfo.SystemCode = {&H0, &H11}
        tSSFCInfo.ServiceCode = {&HB, &HFC}
        serviceCode_For_ReadFelica = {&H9, &H13}
        Sql("INSERT INTO DOORS (DOORNO, DOORTYPE, NOTES) VALUES (3, 0, '正面')")
        mMain = NewMain()
    End Sub

    ''' <summary>Clicks the button with the card in the reader; each message box it shows is answered OK, and their texts returned.</summary>
    Private Function Click(ByVal button As Button, ByVal card As String) As List(Of String)
        Environment.SetEnvironmentVariable("FELICA_CARD", card)
        Return Answer(button)
    End Function

    Private Sub SelectUserRow(ByVal dataType As Short)
        tSysInfo.DataType = dataType
        mMain.tabControl.SelectedIndex = 1
        mMain.dgv_UI.CurrentCell = mMain.dgv_UI(1, 0)
    End Sub

    <Fact>
    Public Sub ReadPasoriPutsTheCardsIDmIntoTheRowAndSaveStoresIt()
        SelectUserRow(0)
        Assert.Empty(Click(mMain.btnReadPasori_UI, IDm & "," & PMm))
        Assert.Equal(IDm, mMain.dgv_UI(1, 0).Value)
        Assert.Equal({"ユーザー情報を更新しますか？", "ユーザー情報を更新しました。"}, Click(mMain.btnUPD_UI, Nothing))
        Assert.Equal(IDm, Query("SELECT IDM FROM USERS"))
    End Sub

    <Fact>
    Public Sub ReadPasoriWithSsfcDecryptsTheBlocksIntoTheIdAndKeepsTheRawSlicesAsEncryptId()
        tSysInfo.SSFCFlg = 1
        tSSFCInfo.ReadBlock = 2
        tSSFCInfo.ShiftByte = {0, 1}
        tSSFCInfo.ReadByte = {8, 2}
        SelectUserRow(1)
        ' Block 0 holds "EMP00042" in its first 8 bytes; block 1's bytes 1-2 are FF FF, which the ID drops.
        Assert.Empty(Click(mMain.btnReadPasori_UI, IDm & "," & PMm & ",454D5030303034320000000000000000,00FFFF00000000000000000000000000"))
        Assert.Equal({IDm, "EMP00042", "454D503030303432FFFF"}, {mMain.dgv_UI(1, 0).Value, mMain.dgv_UI(5, 0).Value, mMain.dgv_UI(13, 0).Value})
        Assert.Equal({"ユーザー情報を更新しますか？", "ユーザー情報を更新しました。"}, Click(mMain.btnUPD_UI, Nothing))
        Assert.Equal(IDm & "|EMP00042|454D503030303432FFFF", Query("SELECT IDM, EMPCD, ENCRYPTID FROM USERS"))
    End Sub

    ''' <summary>Data types 0, 1 and 4 poll for FeliCa and read its IDm, 2 and 3 for Mifare and read its UID; no card, or one of the other kind, gives the message after the reader's wait.</summary>
    <Theory>
    <InlineData(2, "04A1B2C3D4E5F6", "04A1B2C3D4E5F6", Nothing)>
    <InlineData(3, IDm & "," & PMm, Nothing, "カード情報の取得に失敗しました。")>
    <InlineData(0, Nothing, Nothing, "カード情報の取得に失敗しました。")>
    Public Sub ReadPasoriReadsOnlyACardOfTheKindTheDataTypePollsFor(ByVal dataType As Short, ByVal card As String, ByVal cell As String, ByVal message As String)
        SelectUserRow(dataType)
        Assert.Equal(If(message Is Nothing, {}, {message}), Click(mMain.btnReadPasori_UI, card))
        Assert.Equal(cell, mMain.dgv_UI(1, 0).Value)
    End Sub

    <Theory>
    <InlineData(4, "TypeBID運用の場合、Pasori読み込みを行うことはできません。")>
    <InlineData(0, "IDm運用の場合、既に登録されている行に対して" & vbCrLf & "Pasori読み込みを行うことはできません。")>
    Public Sub ReadPasoriIsRefusedForTypeBAndOnARegisteredRow(ByVal dataType As Short, ByVal message As String)
        Sql("INSERT INTO USERS (IDM, EMPNM, VALIDFLG, CERTFLG) VALUES ('" & IDm & "', '山田', 0, 0)")
        SelectUserRow(dataType)
        Click(mMain.btnSearch_UI, Nothing)
        Assert.Equal({message}, Click(mMain.btnReadPasori_UI, "FFFFFFFFFFFFFFFF," & PMm))
        Assert.Equal(IDm, mMain.dgv_UI(1, 0).Value)
    End Sub

    ''' <summary>In IDm mode (0) a record is one block with the IDm; in ID mode (1) two, the second with the ID, which names the user by EMPCD.</summary>
    <Theory>
    <InlineData("00", IDmRecords, IDm)>
    <InlineData("01", "83182230000001010000000000000000,454D5030303034320000000000000000,A0182230000002020000000000000000,454D5030303034320000000000000000", "EMP00042")>
    Public Sub GetHistFromCardImportsTheCardsLogForTheDoor(ByVal idMode As String, ByVal records As String, ByVal id As String)
        Sql("INSERT INTO USERS (IDM, EMPCD, EMPNM, VALIDFLG, CERTFLG) VALUES ('" & IDm & "', 'EMP00042', '山田', 0, 0)")
        mMain.cmbDoorNo_HI.SelectedIndex = 1
        Dim texts = Click(mMain.btnGetHistFromCard_HI, LogCard & idMode & LogCardRest & records)
        Assert.Single(texts)
        Assert.StartsWith("扉番号:　　　　　　[3：正面]", texts(0))
        Assert.Equal("2024/01/02 03:04:06|開錠|" & id & "|3|山田|0000|1;2024/01/02 03:05:00|施錠|" & id & "|3|山田|0000|1",
                     Query("SELECT HISTTIME, STATUS, IDM, DOORNO, EMPNM, CARDCATEGORY, LATESTFLG FROM OPENHISTWORK ORDER BY HISTTIME"))
        Assert.Equal(2, mMain.dgv_HI.RowCount)
        Assert.Equal({"山田", "施錠"}, {mMain.dgv_HI(4, 1).Value, mMain.dgv_HI(5, 1).Value})
        Assert.Empty(Directory.GetFiles(mDir & "3"))
    End Sub

    ''' <summary>Block 0 starts with the record count and the file type. A card without records leaves no log file; a record beyond the card's blocks fails the read and its partly written file goes.</summary>
    <Theory>
    <InlineData("02000000", "が存在しません。")>
    <InlineData("03000100", "カードからの履歴取得でエラーが発生しました。")>
    <InlineData(Nothing, "カードからの履歴取得でエラーが発生しました。")>
    Public Sub GetHistFromCardWithoutAReadableLogImportsNothing(ByVal header As String, ByVal message As String)
        mMain.cmbDoorNo_HI.SelectedIndex = 1
        Dim card = If(header Is Nothing, Nothing, (LogCard & "00" & LogCardRest & IDmRecords).Replace(",02000100", "," & header))
        Dim texts = Click(mMain.btnGetHistFromCard_HI, card)
        Assert.Equal(2, texts.Count)
        Assert.EndsWith(message, texts(1))
        Assert.Equal("0", Query("SELECT COUNT(*) FROM OPENHISTWORK"))
        Assert.Empty(Directory.GetFiles(mDir & "3"))
    End Sub

End Class
