Imports DortaRex

Public Class DortaRexTests

    <Fact>
    Public Sub CtrlParamSavesAndLoadsBackCsv()
        Dim file As String = Path.GetTempFileName()
        Dim p As New CtrlParam
        p.SetDefault()
        p.KeyOpenTime = 7000
        p.SaveCsv(file)
        Dim q As New CtrlParam
        q.LoadCsv(file)
        Assert.Equal(p.KeyOpenTime, q.KeyOpenTime)
    End Sub

End Class
