Imports System.Windows.Forms
Imports SecureStorage

''' <summary>
''' The Excel buttons of the history, users and doors tabs, on a fresh database in a temporary
''' application folder: the search fills the grid, the export writes the same search through the Excel
''' stand-in to the file chosen in the save dialog (CSV).
''' </summary>
Public Class ExcelExportTests
    Inherits AppFolderTest

    Private ReadOnly mFrm As frmMain

    Public Sub New()
        Sql("INSERT INTO DOORS VALUES (1,0,'B1','S1','L1','正面','C01','2024/05/01 10:00:00'),(2,1,'B2','S2','L2','裏口, 倉庫','C01','2024/05/02 11:00:00');" &
            "INSERT INTO USERS (IDM,EMPCD,EMPNM,EMPKN,VALIDFLG,VALIDTERM,CERTFLG,NOTES) VALUES ('01AB','0001','山田','ヤマダ',0,'2025/12/31',0,'備考'),('02CD','0002','鈴木','スズキ',1,'2024/12/31',1,'');" &
            "INSERT INTO DOORUSER VALUES (1,1),(2,1),(1,2);" &
            "INSERT INTO OPENHISTWORK VALUES ('2024/05/03 09:15:00','開錠','01AB',1,'山田','2024/05/04 08:00:00','利用者',1),('2024/05/03 12:00:00','開錠','02CD',2,'鈴木','2024/05/04 08:00:00','利用者',0),('2024/05/03 18:40:30','施錠','01AB',2,'山田','2024/05/04 08:00:00','利用者',0)")
        mFrm = NewMain()
    End Sub

    ' The R/W type texts of door types 0 and 1.
    Private ReadOnly T0 As String = stGetDoorTypeCodeData("0"), T1 As String = stGetDoorTypeCodeData("1")

    ''' <summary>Clicks search, then the Excel button: the save dialog gets the file name, the completion message is
    ''' answered. Returns the file's lines.</summary>
    Private Function Export(ByVal tab As Integer, ByVal search As Button, ByVal excel As Button) As String()
        Dim file As String = mDir & "out.xls"
        mFrm.tabControl.SelectedIndex = tab
        search.PerformClick()
        Assert.Equal({"Excel書き出しが完了しました。"}, Answer(excel, Sub(f) Enter(f, file)))
        Return IO.File.ReadAllLines(file)
    End Function

    <Fact>
    Public Sub HistoryExportWritesTheSearchedRows()
        mFrm.txtIdm_HI.Text = "01AB"
        Dim lines As String() = Export(0, mFrm.btnSearch_HI, mFrm.btnOutputExcel_HI)
        Assert.Equal({"扉番号,備考,開錠時刻,IDm,氏名,状態,カード分類,履歴取得日",
                      "1,正面,2024/05/03 09:15:00,01AB,山田,開錠,利用者,2024/05/04 08:00:00",
                      "2,""裏口, 倉庫"",2024/05/03 18:40:30,01AB,山田,施錠,利用者,2024/05/04 08:00:00"}, lines)
        Assert.Equal(2, mFrm.dgv_HI.RowCount)
    End Sub

    <Fact>
    Public Sub UsersExportWritesOneRowPerUserAndDoor()
        Dim lines As String() = Export(1, mFrm.btnSearch_UI, mFrm.btnOutputExcel_UI)
        Assert.Equal({"IDm,氏名,ID,氏名カナ,有無効フラグ,カード有効期間,認証フラグ,利用者備考,扉番号,扉備考,企業コード,基板番号,シリアルNo,ロットNo,R/Wタイプ",
                      "01AB,山田,0001,ヤマダ,有効,2025/12/31,有効,備考,1,正面,C01,B1,S1,L1," & T0,
                      "01AB,山田,0001,ヤマダ,有効,2025/12/31,有効,備考,2,""裏口, 倉庫"",C01,B2,S2,L2," & T1,
                      "02CD,鈴木,0002,スズキ,無効,2024/12/31,無効,,1,正面,C01,B1,S1,L1," & T0}, lines)
    End Sub

    <Fact>
    Public Sub DoorsExportWritesOneRowPerDoorAndUser()
        Dim lines As String() = Export(2, mFrm.btnSearch_DI, mFrm.btnOutputExcel_DI)
        Assert.Equal({"扉番号,備考,企業コード,基板番号,シリアルNo,ロットNo,R/Wタイプ,同期時刻,IDm,ID,氏名,氏名カナ,有無効フラグ,有効期限,認証フラグ,利用者備考",
                      "1,正面,C01,B1,S1,L1," & T0 & ",2024/05/01 10:00:00,01AB,0001,山田,ヤマダ,有効,2025/12/31,有効,備考",
                      "1,正面,C01,B1,S1,L1," & T0 & ",2024/05/01 10:00:00,02CD,0002,鈴木,スズキ,無効,2024/12/31,無効,",
                      "2,""裏口, 倉庫"",C01,B2,S2,L2," & T1 & ",2024/05/02 11:00:00,01AB,0001,山田,ヤマダ,有効,2025/12/31,有効,備考"}, lines)
    End Sub

End Class
