' Stands in for DAO (the Jet/Access data access objects): the DBEngine, Workspace, Database, Recordset and Field members SecureStorage calls, over SQLite files through Mono.Data.Sqlite.
Imports Mono.Data.Sqlite

Public Enum RecordsetTypeEnum
    dbOpenDynaset = 2
    dbOpenSnapshot = 4
End Enum

Public Enum RecordsetOptionEnum
    dbFailOnError = 128
End Enum

Public Class DBEngine
    Private ReadOnly ws As New Workspace

    ''' <summary>
    ''' Only the default workspace exists; every index gives it.
    ''' </summary>
    Public ReadOnly Property Workspaces(ByVal Index As Object) As Workspace
        Get
            Return ws
        End Get
    End Property
End Class

''' <summary>
''' One SQLite connection per database file, shared by every Database opened on it, so a second
''' OpenDatabase of the same file sees the rows the first wrote in the running transaction.
''' </summary>
Friend Class DbFile
    Friend Conn As SqliteConnection
    Friend Users As Integer
End Class

''' <summary>
''' A transaction begun here covers every file open now or opened before it ends. Each level is a
''' SQLite savepoint on each file, so BeginTrans nests as in DAO.
''' </summary>
Public Class Workspace
    Private ReadOnly files As New Dictionary(Of String, DbFile)(StringComparer.OrdinalIgnoreCase)
    Private level As Integer

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(JetLike))
        SqliteFunction.RegisterFunction(GetType(JetFormat))
    End Sub

    ''' <summary>
    ''' ReadOnly and Connect (the Access password) mean nothing to SQLite. A missing file fails, as
    ''' in DAO, instead of being created.
    ''' </summary>
    Public Function OpenDatabase(ByVal Name As String, Optional ByVal Options As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Connect As Object = Nothing) As Database
        Dim path = IO.Path.GetFullPath(Name.Replace("\"c, IO.Path.DirectorySeparatorChar))
        Dim f As DbFile = Nothing
        If Not files.TryGetValue(path, f) Then
            f = New DbFile With {.Conn = New SqliteConnection("Data Source=" & path & ";FailIfMissing=True")}
            f.Conn.Open()
            For i = 1 To level
                Run(f, "SAVEPOINT t" & i)
            Next
            files.Add(path, f)
        End If
        f.Users += 1
        Return New Database(Me, f)
    End Function

    Public Sub BeginTrans()
        level += 1
        For Each f In files.Values
            Run(f, "SAVEPOINT t" & level)
        Next
    End Sub

    Public Sub CommitTrans(Optional ByVal Options As Integer = 0)
        EndTrans("RELEASE t" & level)
    End Sub

    ''' <summary>
    ''' With no transaction running this does nothing.
    ''' </summary>
    Public Sub Rollback()
        EndTrans("ROLLBACK TO t" & level & ";RELEASE t" & level)
    End Sub

    ''' <summary>
    ''' Rolls back what is still pending, as DAO does; the workspace stays usable.
    ''' </summary>
    Public Sub Close()
        Do While level > 0
            Rollback()
        Loop
    End Sub

    Private Sub EndTrans(ByVal sql As String)
        If level = 0 Then Exit Sub
        For Each f In files.Values
            Run(f, sql)
        Next
        level -= 1
        Release()
    End Sub

    ''' <summary>
    ''' Closes the files no Database uses once no transaction holds them.
    ''' </summary>
    Friend Sub Release()
        If level > 0 Then Exit Sub
        For Each p In files.Where(Function(x) x.Value.Users = 0).ToList()
            p.Value.Conn.Dispose()
            files.Remove(p.Key)
        Next
    End Sub

    Private Shared Sub Run(ByVal f As DbFile, ByVal sql As String)
        Using cmd As New SqliteCommand(sql, f.Conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class

Public Class Database
    Private ReadOnly ws As Workspace
    Private file As DbFile

    Friend Sub New(ByVal w As Workspace, ByVal f As DbFile)
        ws = w
        file = f
    End Sub

    ''' <summary>
    ''' Every type reads all rows at once, which is what a snapshot gives; the code reads dynasets
    ''' the same way and writes through Execute.
    ''' </summary>
    Public Function OpenRecordset(ByVal Name As String, Optional ByVal Type As Object = Nothing) As Recordset
        Using cmd As New SqliteCommand(Jet.Mend(Name), file.Conn), r = cmd.ExecuteReader()
            Return New Recordset(r)
        End Using
    End Function

    Public Sub Execute(ByVal Query As String, Optional ByVal Options As Object = Nothing)
        Using cmd As New SqliteCommand(Jet.Mend(Query), file.Conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Uncommitted work stays with the workspace's transaction.
    ''' </summary>
    Public Sub Close()
        If file Is Nothing Then Exit Sub
        file.Users -= 1
        file = Nothing
        ws.Release()
    End Sub
End Class

Public Class Recordset
    Private ReadOnly names As New List(Of String)
    Private ReadOnly rows As New List(Of Object())
    Private pos As Integer

    Friend Sub New(ByVal r As SqliteDataReader)
        For i = 0 To r.FieldCount - 1
            names.Add(r.GetName(i))
        Next
        While r.Read()
            Dim v(r.FieldCount - 1) As Object
            For i = 0 To v.Length - 1
                v(i) = r.GetValue(i)
                ' Jet's Long Integer is 32-bit.
                If TypeOf v(i) Is Long AndAlso Math.Abs(CLng(v(i))) <= Integer.MaxValue Then v(i) = CInt(v(i))
            Next
            rows.Add(v)
        End While
    End Sub

    Public ReadOnly Property EOF As Boolean
        Get
            Return pos >= rows.Count
        End Get
    End Property

    ''' <summary>
    ''' As in DAO, the records reached so far: 1 right after opening when any row exists.
    ''' </summary>
    Public ReadOnly Property RecordCount As Integer
        Get
            Return Math.Min(pos + 1, rows.Count)
        End Get
    End Property

    Public ReadOnly Property Fields(ByVal Name As String) As Field
        Get
            If EOF Then Throw New InvalidOperationException("No current record.")
            Dim i = names.FindIndex(Function(n) String.Equals(n, Name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New IndexOutOfRangeException("Item not found in this collection.")
            Return New Field(rows(pos)(i))
        End Get
    End Property

    Public Sub MoveNext()
        If EOF Then Throw New InvalidOperationException("No current record.")
        pos += 1
    End Sub

    Public Sub Close()
    End Sub
End Class

Public Class Field
    ''' <summary>
    ''' A NULL reads as DBNull; dates come as the stored text yyyy/MM/dd HH:mm:ss.
    ''' </summary>
    Public ReadOnly Property Value As Object

    Friend Sub New(ByVal v As Object)
        Value = v
    End Sub
End Class
