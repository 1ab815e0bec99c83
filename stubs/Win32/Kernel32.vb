' Stands in for kernel32 (profile strings, CreateProcess and its handles, FormatMessage) and ReadFelica.dll's SSFCDecrypt, which basPublic.vb declared.
Option Strict Off
Imports System.IO

Module Kernel32

    ''' <summary>Reads Key in [Section] of an INI file (case-insensitive); a missing file or key gives Def. Writes the value and a null into ret.</summary>
    Public Function GetPrivateProfileStringA(ByVal Sname As String, ByVal Iname As String, ByVal Def As String, ByRef ret As String, ByVal size As Short, ByVal Fname As String) As Short
        Dim v As String = Def, l = IniLines(Fname), i = IniKeyLine(l, Sname, Iname, 0)
        If i >= 0 Then v = l(i).Substring(l(i).IndexOf("=") + 1).Trim()
        v = Left(v, size - 1)
        ret = v & New String(ChrW(0), size - v.Length)
        Return v.Length
    End Function

    ''' <summary>Sets Key=Value in [Section] of an INI file, adding the key, section or file when missing. 0 on failure.</summary>
    Public Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Try
            Dim j As Integer, l = IniLines(lpFileName), i = IniKeyLine(l, lpApplicationName, lpKeyName, j), line = lpKeyName & "=" & lpString
            If i >= 0 Then
                l(i) = line
            ElseIf j >= 0 Then
                l.Insert(j, line)
            Else
                l.AddRange({"[" & lpApplicationName & "]", line})
            End If
            File.WriteAllLines(lpFileName, l)
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function IniLines(ByVal f As String) As List(Of String)
        Return If(File.Exists(f), New List(Of String)(File.ReadAllLines(f)), New List(Of String))
    End Function

    ''' <summary>Index of the key's line or -1; secEnd is after the section's last non-blank line, -1 with no section.</summary>
    Private Function IniKeyLine(ByVal l As List(Of String), ByVal sec As String, ByVal key As String, ByRef secEnd As Integer) As Integer
        Dim inSec = False
        secEnd = -1
        For i = 0 To l.Count - 1
            Dim t = l(i).Trim()
            If t.StartsWith("[") Then
                If inSec Then Return -1
                inSec = String.Equals(t.Trim("["c, "]"c).Trim(), sec, StringComparison.OrdinalIgnoreCase)
                If inSec Then secEnd = i + 1
            ElseIf inSec AndAlso t.Contains("=") AndAlso String.Equals(t.Substring(0, t.IndexOf("=")).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                Return i
            ElseIf inSec AndAlso t <> "" Then
                secEnd = i + 1
            End If
        Next
        Return -1
    End Function

    Private ReadOnly Procs As New Dictionary(Of Integer, Process)
    Private NextHandle As Integer = 4

    ''' <summary>Starts the program named first in lpCommandLine (a .exe runs through mono off Windows, the arguments' backslashes kept as Windows keeps them) with the rest as arguments, in the current directory.</summary>
    Public Function CreateProcess(ByVal lpApplicationName As String, ByVal lpCommandLine As String, ByRef lpProcessAttributes As SECURITY_ATTRIBUTES, ByRef lpThreadAttributes As SECURITY_ATTRIBUTES,
            ByVal bInheritHandles As Integer, ByVal dwCreationFlags As Integer, ByVal lpEnvironment As String,
            ByVal lpCurrentDriectory As String, ByRef lpStartupInfo As STARTUPINFO, ByRef lpProcessInformation As PROCESS_INFORMATION) As Integer
        Dim exe = lpCommandLine, args = "", p = lpCommandLine.IndexOf(" ")
        While p > 0
            If File.Exists(FixPath(lpCommandLine.Substring(0, p))) Then exe = lpCommandLine.Substring(0, p) : args = lpCommandLine.Substring(p + 1) : Exit While
            p = lpCommandLine.IndexOf(" ", p + 1)
        End While
        exe = FixPath(exe)
        Dim psi As New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .WorkingDirectory = If(lpCurrentDriectory, Environment.CurrentDirectory)}
        If Path.DirectorySeparatorChar = "/"c AndAlso exe.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then
            psi.FileName = "mono" : psi.Arguments = """" & exe & """ " & args.Replace("\", "\\")
        End If
        Try
            Dim pr = Process.Start(psi)
            SyncLock Procs
                lpProcessInformation.hProcess = NextHandle : Procs(NextHandle) = pr
                lpProcessInformation.hThread = NextHandle + 4 : Procs(NextHandle + 4) = pr
                NextHandle += 8
            End SyncLock
            lpProcessInformation.dwProcessId = pr.Id
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function FixPath(ByVal s As String) As String
        Return s.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    ''' <summary>0 when the process has ended, WAIT_TIMEOUT after dwMilliseconds, WAIT_FAILED for an unknown handle.</summary>
    Public Function WaitForSingleObject(ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
        If Not Procs.ContainsKey(hHandle) Then Return WAIT_FAILED
        Return If(Procs(hHandle).WaitForExit(dwMilliseconds), STATUS_WAIT_0, WAIT_TIMEOUT)
    End Function

    ''' <summary>The exit code, or STILL_ACTIVE (259) while the process runs.</summary>
    Public Function GetExitCodeProcess(ByVal hProcess As Integer, ByRef lpExitCode As Integer) As Integer
        If Not Procs.ContainsKey(hProcess) Then Return 0
        lpExitCode = If(Procs(hProcess).HasExited, Procs(hProcess).ExitCode, STILL_ACTIVE)
        Return 1
    End Function

    Public Function CloseHandle(ByVal hObject As Integer) As Integer
        SyncLock Procs
            Return If(Procs.Remove(hObject), 1, 0)
        End SyncLock
    End Function

    ''' <summary>Writes the system's text for dwMessageId and a null into lpBuffer; returns its length.</summary>
    Public Function FormatMessage(ByVal dwFlags As Integer, ByRef lpSource As String, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer,
            ByRef lpBuffer As String, ByVal nSize As Integer, ByRef Arguments As Integer) As Integer
        Dim t = Left(New System.ComponentModel.Win32Exception(dwMessageId).Message, nSize - 1)
        lpBuffer = t & New String(ChrW(0), nSize - t.Length)
        Return t.Length
    End Function

    ''' <summary>
    ''' Plain stand-in for the maker's SSFC decryption, which no package provides: it does not
    ''' decrypt, it returns its input data as the result (retval = data) and 0 for success.
    ''' </summary>
    Public Function SSFCDecrypt(ByVal idm As String, ByVal length As Short, ByVal data As String, ByRef retval As String) As Integer
        retval = data
        Return 0
    End Function

End Module
