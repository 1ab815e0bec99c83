Imports System.Diagnostics
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports SecureStorage

' The tests share SecureStorage's module state (tSysInfo, iAuth) and WinForms: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' SecureStorage on a copy of its shipped ini and database (made from SecureStorage.sql) in a temporary
''' application folder; the base of the SecureStorage test classes.
''' </summary>
Public MustInherit Class AppFolderTest
    Implements IDisposable

    Protected ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & Path.DirectorySeparatorChar

    Protected Sub New()
        Dim src As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(src, "SecureStorageSuite.sln"))
            src = Path.GetDirectoryName(src.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        src = Path.Combine(src, "003_SecureStorage", "src")
        Directory.CreateDirectory(mDir & "Secu2")
        File.Copy(Path.Combine(src, "SecureStorage.ini"), mDir & "SecureStorage.ini")
        Sql(".read '" & Path.Combine(src, "SecureStorage.sql") & "'")
        File.WriteAllText(mDir & "Secu2/E_Locker.exe.config", "<configuration/>")
        ' What subGetSystemInfo sets from the ini beside the exe (under the test host that is the SDK's folder).
        tSysInfo.AppPath = mDir
        tSysInfo.DefaultLogDir = mDir
        tSysInfo.LogPtnCnt = 2
        tSysInfo.LogPtn = {New LOGDISP With {.STime = "06:00", .ETime = "22:00", .Color = "&H000000"},
                           New LOGDISP With {.STime = "22:00", .ETime = "06:00", .Color = "&HFF0000"}}
        iAuth = 0   ' an administrator: all tabs usable
    End Sub

    Protected Sub Sql(ByVal command As String)
        Process.Start(New ProcessStartInfo("sqlite3", """" & mDir & "SecureStorage.mdb"" """ & command & """") With {.UseShellExecute = False}).WaitForExit()
    End Sub

    ''' <summary>Clicks the button; a message box it shows is closed, and its text returned (Nothing if none).</summary>
    Protected Function ClickAndCloseMessage(ByVal button As Button) As String
        Dim text As String = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           text = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                           f.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
            t.Start()
            button.PerformClick()
        End Using
        Return text
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' The program may have made the folder its current directory (ChDir).
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(mDir, True)
    End Sub

End Class
