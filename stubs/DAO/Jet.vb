' Stands in for the Jet SQL dialect DAO reads: mends the few constructs SQLite reads differently, and gives SQLite Jet's LIKE and FORMAT.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module Jet
    ''' <summary>
    ''' Outside quoted text, #date# literals and NOW become quoted 'yyyy/MM/dd HH:mm:ss' text, the
    ''' form dates are stored in. UPDATE a INNER JOIN b ON x SET a.c=e WHERE y becomes
    ''' UPDATE a SET c=e FROM b WHERE (x) AND (y).
    ''' </summary>
    Friend Function Mend(ByVal sql As String) As String
        Dim parts = Regex.Split(sql, "('(?:[^']|'')*')")
        For i = 0 To parts.Length - 1 Step 2
            parts(i) = Regex.Replace(parts(i), "#([^#]*)#", Function(m) Stamp(Date.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture)))
            parts(i) = Regex.Replace(parts(i), "\bNOW\b(\s*\(\s*\))?", Function(m) Stamp(Now), RegexOptions.IgnoreCase)
        Next
        sql = String.Concat(parts)
        Dim u = Regex.Match(sql, "^\s*UPDATE\s+(\w+)\s+INNER\s+JOIN\s+(\w+)\s+ON\s+(.+?)\s+SET\s+(.+?)(?:\s+WHERE\s+(.+))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If u.Success Then
            sql = "UPDATE " & u.Groups(1).Value & " SET " & Regex.Replace(u.Groups(4).Value, "\b" & u.Groups(1).Value & "\.(\w+)\s*=", "$1=", RegexOptions.IgnoreCase) &
                  " FROM " & u.Groups(2).Value & " WHERE (" & u.Groups(3).Value & ")" & If(u.Groups(5).Success, " AND (" & u.Groups(5).Value & ")", "")
        End If
        Return sql
    End Function

    Private Function Stamp(ByVal d As Date) As String
        Return "'" & d.ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
    End Function
End Module

''' <summary>
''' Jet's LIKE: * any run, ? one character, # one digit, [..] and [!..] a set; case is ignored.
''' </summary>
<SqliteFunction(Name:="like", Arguments:=2, FuncType:=FunctionType.Scalar)>
Friend Class JetLike
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If IsDBNull(args(0)) OrElse IsDBNull(args(1)) Then Return DBNull.Value
        Dim re = "^"
        For Each m As Match In Regex.Matches(CStr(args(0)), "\[[^\]]*\]|.", RegexOptions.Singleline)
            Select Case m.Value
                Case "*" : re &= ".*"
                Case "?" : re &= "."
                Case "#" : re &= "[0-9]"
                Case Else : re &= If(m.Length > 1, Regex.Replace(m.Value, "^\[!", "[^"), Regex.Escape(m.Value))
            End Select
        Next
        Return If(Regex.IsMatch(CStr(args(1)), re & "$", RegexOptions.IgnoreCase Or RegexOptions.Singleline), 1, 0)
    End Function
End Class

''' <summary>
''' Jet's FORMAT of a date with yyyy, mm, dd, hh, nn and ss; mm right after hh is minutes.
''' </summary>
<SqliteFunction(Name:="FORMAT", Arguments:=2, FuncType:=FunctionType.Scalar)>
Friend Class JetFormat
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        Dim d As Date
        If IsDBNull(args(0)) OrElse Not Date.TryParse(CStr(args(0)), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return args(0)
        Dim hour = False
        Dim f = Regex.Replace(CStr(args(1)), "yyyy|mm|dd|hh|nn|ss", Function(m)
                                                                      Dim t = m.Value.ToLowerInvariant()
                                                                      If t = "mm" AndAlso Not hour Then t = "MM"
                                                                      If t = "nn" Then t = "mm"
                                                                      If t = "hh" Then t = "HH"
                                                                      hour = (t = "HH")
                                                                      Return t
                                                                  End Function, RegexOptions.IgnoreCase)
        Return d.ToString(f, CultureInfo.InvariantCulture)
    End Function
End Class
