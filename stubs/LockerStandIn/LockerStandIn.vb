' Stands in for the door locker on the serial line: answers SecPort's frames on stdin/stdout from a small state file.
Imports System.Globalization
Imports System.Text

''' <summary>
''' LockerStandIn.exe &lt;state file&gt;, joined to a pty by socat. The state file has the lines
''' clock=&lt;seconds the locker's clock is ahead of this computer's&gt;, serial=, company=0x&lt;hex&gt;, idmode=, idsize=,
''' then id=&lt;32 hex digits&gt;,&lt;size&gt;,&lt;mode&gt; per registered ID and
''' log=&lt;yyyy/MM/dd HH:mm:ss&gt;,0x&lt;event number&gt;,&lt;card type&gt;,&lt;key state&gt;,&lt;32 hex digits&gt; per record.
''' Each request gets ACK, then a frame of the same type: command code, error (0, or 1 for what it does not know), data.
''' A log or ID reply without a record (command and error only) ends the list.
''' </summary>
Module LockerStandIn
    Private ReadOnly DateBase As New DateTime(2000, 1, 1)
    Private mStateFile As String
    Private mClock As Long
    Private mSerial As String = ""
    Private mCompany As Integer, mIdMode As Integer, mIdSize As Integer
    Private mIds As New List(Of String)
    Private mLogs As New List(Of String)
    Private mIdPos As Integer, mLogPos As Integer
    Private mIn As Stream

    Sub Main(ByVal args() As String)
        mStateFile = args(0)
        For Each line As String In File.ReadAllLines(mStateFile)
            Dim k As Integer = line.IndexOf("="c)
            If k < 0 Then Continue For
            Dim v As String = line.Substring(k + 1).Trim
            Select Case line.Substring(0, k).Trim
                Case "clock" : mClock = CLng(v)
                Case "serial" : mSerial = v
                Case "company" : mCompany = Convert.ToInt32(v, 16)
                Case "idmode" : mIdMode = CInt(v)
                Case "idsize" : mIdSize = CInt(v)
                Case "id" : mIds.Add(v)
                Case "log" : mLogs.Add(v)
            End Select
        Next
        mIn = Console.OpenStandardInput()
        Dim out As Stream = Console.OpenStandardOutput()
        Dim reply() As Byte = Nothing
        Do
            Dim c As Byte = NextByte()
            If c = &H15 AndAlso reply IsNot Nothing Then
                'NACK: the same reply again
                out.Write(reply, 0, reply.Length)
            ElseIf c = &H2 Then
                'type, length (2), payload, ETX; then the XOR of all of them
                Dim frame As New List(Of Byte) From {NextByte(), NextByte(), NextByte()}
                For i As Integer = 0 To frame(1) * 256 + frame(2)
                    frame.Add(NextByte())
                Next
                If frame(frame.Count - 1) <> 3 OrElse NextByte() <> Bcc(frame) Then
                    out.WriteByte(&H15)
                Else
                    Dim data() As Byte = Answer(frame(0), frame.GetRange(3, frame.Count - 4).ToArray())
                    Dim r As New List(Of Byte) From {frame(0)}
                    Put(r, data.Length, 2)
                    r.AddRange(data)
                    r.Add(3)
                    r.Insert(0, 2)
                    r.Add(Bcc(r.GetRange(1, r.Count - 1)))
                    reply = r.ToArray()
                    out.WriteByte(6)
                    out.Write(reply, 0, reply.Length)
                End If
            End If
            out.Flush()
        Loop
    End Sub

    Private Function Answer(ByVal type As Byte, ByVal p() As Byte) As Byte()
        Dim r As New List(Of Byte)
        Dim err As Byte = 0
        Select Case If(type = 1, p(0) * 256 + p(1), -1)
            Case &H1 'SetDateAndTime: seconds since 2000 at 2-5
                mClock = CLng((DateBase.AddSeconds(U32(p, 2)) - Now).TotalSeconds)
                Save()
            Case &H2 'GetDateAndTime
                Put(r, Seconds(Now.AddSeconds(mClock)), 4)
            Case &H3 'GetUserLog: first at 2, start date at 3-6, event types (LogType flags) at 7
                If p(2) <> 0 Then mLogPos = 0
                Do While mLogPos < mLogs.Count
                    Dim f() As String = mLogs(mLogPos).Split(","c)
                    Dim d As Long = Seconds(DateTime.ParseExact(f(0), "yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture))
                    Dim ev As Integer = Convert.ToInt32(f(1), 16)
                    mLogPos += 1
                    If d >= U32(p, 3) AndAlso ((ev >> 8) And p(7)) <> 0 Then
                        Put(r, d, 4)
                        Put(r, ev, 2)
                        r.Add(CByte(f(2)))
                        r.Add(CByte(f(3)))
                        r.AddRange(HexBytes(f(4)))
                        Put(r, 0, 4)
                        Exit Do
                    End If
                Loop
            Case &H9 'SetUserId: ID at 2-17, size at 18, mode at 19
                Dim id As String = BitConverter.ToString(p, 2, 16).Replace("-", "")
                mIds.RemoveAll(Function(x) x.StartsWith(id))
                mIds.Add(id & "," & p(18) & "," & p(19))
                Save()
            Case &HA 'GetUserId: first at 2; last flag, ID, size, mode, 14 reserved
                If p(2) <> 0 Then mIdPos = 0
                If mIdPos < mIds.Count Then
                    Dim f() As String = mIds(mIdPos).Split(","c)
                    mIdPos += 1
                    r.Add(If(mIdPos = mIds.Count, CByte(1), CByte(0)))
                    r.AddRange(HexBytes(f(0)))
                    r.Add(CByte(f(1)))
                    r.Add(CByte(f(2)))
                    r.AddRange(New Byte(13) {})
                End If
            Case &HC 'ClearUserIdAll
                mIds.Clear()
                Save()
            Case &HD 'GetSerialNumber: 16 bytes
                Dim s(15) As Byte
                Encoding.ASCII.GetBytes(mSerial, 0, mSerial.Length, s, 0)
                r.AddRange(s)
            Case &H1001 'GetParam: number at 2-3; number, value (4)
                Dim n As Integer = p(2) * 256 + p(3)
                Put(r, n, 2)
                Select Case n
                    Case 27 : Put(r, mCompany, 4)
                    Case 17 : Put(r, mIdMode, 4)
                    Case 40 : Put(r, mIdSize, 4)
                    Case Else : err = 1
                End Select
            Case Else
                err = 1
        End Select
        r.InsertRange(0, New Byte() {p(0), p(1), 0, err})
        Return r.ToArray()
    End Function

    Private Sub Save()
        Dim lines As New List(Of String) From {"clock=" & mClock, "serial=" & mSerial, "company=0x" & mCompany.ToString("X4"), "idmode=" & mIdMode, "idsize=" & mIdSize}
        For Each id As String In mIds
            lines.Add("id=" & id)
        Next
        For Each l As String In mLogs
            lines.Add("log=" & l)
        Next
        File.WriteAllLines(mStateFile, lines)
    End Sub

    Private Function NextByte() As Byte
        Dim c As Integer = mIn.ReadByte()
        If c < 0 Then End
        Return CByte(c)
    End Function

    Private Function Bcc(ByVal b As List(Of Byte)) As Byte
        Dim x As Byte = 0
        For Each c As Byte In b
            x = x Xor c
        Next
        Return x
    End Function

    Private Sub Put(ByVal r As List(Of Byte), ByVal v As Long, ByVal n As Integer)
        For i As Integer = n - 1 To 0 Step -1
            r.Add(CByte((v >> (8 * i)) And &HFF))
        Next
    End Sub

    Private Function U32(ByVal p() As Byte, ByVal i As Integer) As Long
        Return (CLng(p(i)) << 24) Or (CLng(p(i + 1)) << 16) Or (CLng(p(i + 2)) << 8) Or p(i + 3)
    End Function

    Private Function Seconds(ByVal d As DateTime) As Long
        Return CLng((d - DateBase).TotalSeconds)
    End Function

    Private Function HexBytes(ByVal s As String) As Byte()
        Dim b(15) As Byte
        For i As Integer = 0 To 15
            b(i) = Convert.ToByte(s.Substring(i * 2, 2), 16)
        Next
        Return b
    End Function
End Module
