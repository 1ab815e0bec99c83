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

    ''' <summary>The folder of SecureStorageSuite.sln.</summary>
    Protected ReadOnly mRoot As String = AppDomain.CurrentDomain.BaseDirectory

    Protected Sub New()
        Do Until File.Exists(Path.Combine(mRoot, "SecureStorageSuite.sln"))
            mRoot = Path.GetDirectoryName(mRoot.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Dim src As String = Path.Combine(mRoot, "003_SecureStorage", "src")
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
        tSysInfo.DataType = 0
        tSysInfo.SSFCFlg = 0
        iAuth = 0   ' an administrator: all tabs usable
        ' Mono's file dialogs open on the desktop folder and refuse a typed name while it is missing (no ~/Desktop on a fresh machine).
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Path.GetTempPath())
    End Sub

    Protected Sub Sql(ByVal command As String)
        Query(command)
    End Sub

    ''' <summary>sqlite3's output for the SQL on the given database file (the application's by default), its lines joined by ";".</summary>
    Protected Function Query(ByVal sql As String, Optional ByVal db As String = Nothing) As String
        Return Output("sqlite3", """" & If(db, mDir & "SecureStorage.mdb") & """ """ & sql & """").Replace(vbLf, ";")
    End Function

    ''' <summary>What the program writes to standard output when run with the arguments, trimmed, once it has ended.</summary>
    Protected Shared Function Output(ByVal program As String, ByVal args As String) As String
        Using p = Process.Start(New ProcessStartInfo(program, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim s = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return s.Trim()
        End Using
    End Function

    ''' <summary>socat joins a new pty, linked as link, to command (the locker stand-in); returns when the link is there (5 s at most).</summary>
    Friend Shared Function StartSocat(ByVal link As String, ByVal command As String) As Process
        Dim socat As Process = Process.Start("socat", "pty,link=" & link & ",raw,echo=0 ""EXEC:" & command & """")
        For i As Integer = 1 To 100
            If File.Exists(link) Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Return socat
    End Function

    Private ReadOnly mMains As New List(Of frmMain)

    ''' <summary>
    ''' The main window as frmLogin opens it after a login, on the given tab (a button on a hidden tab ignores
    ''' PerformClick); disposed with the folder.
    ''' </summary>
    Protected Function NewMain(Optional ByVal tab As Integer = 0) As frmMain
        Dim main As New frmMain
        mMains.Add(main)
        main.Show()
        main.tabControl.SelectedIndex = tab
        Return main
    End Function

    ''' <summary>
    ''' Runs act; each message box it shows is answered with its first button (OK or Yes) and its text kept.
    ''' Any other form it opens is handed once to onDialog, if given.
    ''' </summary>
    Protected Function Answer(ByVal act As Action, Optional ByVal onDialog As Action(Of Form) = Nothing) As List(Of String)
        Dim texts As New List(Of String), seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim field = Function(f As Form, name As String) f.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If Not f.Visible OrElse Not seen.Add(f) Then Continue For
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           texts.Add(CStr(field(f, "msgbox_text")))
                                           CType(field(f, "buttons"), Button())(0).PerformClick()
                                       ElseIf onDialog IsNot Nothing Then
                                           f.BeginInvoke(Sub() onDialog(f))
                                       End If
                                       Exit For
                                   Next
                               End Sub
            t.Start()
            act()
        End Using
        Return texts
    End Function

    Protected Function Answer(ByVal button As Button, Optional ByVal onDialog As Action(Of Form) = Nothing) As List(Of String)
        Return Answer(AddressOf button.PerformClick, onDialog)
    End Function

    ''' <summary>A click on a grid cell, as the grid reports it (CellContentClick, or CellClick).</summary>
    Protected Shared Sub ClickCell(ByVal grid As DataGridView, ByVal col As Integer, ByVal row As Integer, Optional ByVal content As Boolean = True)
        GetType(DataGridView).GetMethod(If(content, "OnCellContentClick", "OnCellClick"), BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(col, row)})
    End Sub

    ''' <summary>Picks the item at index in a combo cell's drop-down, as a user does, and leaves the cell.</summary>
    Protected Shared Sub Choose(ByVal grid As DataGridView, ByVal col As Integer, ByVal row As Integer, ByVal index As Integer)
        grid.CurrentCell = grid(col, row)
        grid.BeginEdit(True)
        DirectCast(grid.EditingControl, ComboBox).SelectedIndex = index
        grid.EndEdit()
    End Sub

    ''' <summary>Types text into an input box or file dialog and accepts it.</summary>
    Protected Shared Sub Enter(ByVal f As Form, ByVal text As String)
        Dim box = Descendants(f).First(Function(c) TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso DirectCast(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown))
        box.Text = text
        DirectCast(f.AcceptButton, Button).PerformClick()
    End Sub

    Private Shared Function Descendants(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        mMains.ForEach(Sub(f) f.Dispose())
        ' The program may have made the folder its current directory (ChDir).
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(mDir, True)
    End Sub

End Class
