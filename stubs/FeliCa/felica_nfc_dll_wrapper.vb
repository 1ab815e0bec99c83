' Stands in for felica_nfc_dll_wrapper, the NFC reader library: one reader holding the card the FELICA_CARD environment variable names; it tells the poll window of the card as the library does, by its registered messages.
Option Strict On
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Felica_Nfc_Read
    ''' <summary>
    ''' FELICA_CARD = "IDm,PMm,block0,block1,..." in hex (16 bytes a block) for a FeliCa card, or just "UID"
    ''' for a Mifare card. Unset, the reader holds no card. All instances share the one reader.
    ''' Read/Write Without Encryption use block n of the list whatever the service code.
    ''' </summary>
    Public Class felica_nfc_dll_wrapper
        Private Shared mInit, mOpen, mPolling, mAccess As Boolean
        Private Shared mLastError As UInteger
        Private Shared mHwnd As IntPtr
        Private Shared mFindMsg, mEnableMsg As String
        Private Shared mTarget As UInteger
        Private Shared mCard As String()
        Private Shared mBlocks As List(Of Byte())
        Private Shared mDevInfo As IntPtr = Marshal.AllocHGlobal(64)

        <DllImport("User32.dll")>
        Private Shared Function RegisterWindowMessage(ByVal lpString As String) As UInteger
        End Function

        ''' <summary>Posts the message registered under name to the poll window through the WinForms message queue (Mono's XplatUI.PostMessage).</summary>
        Private Shared Sub Post(ByVal name As String, ByVal lParam As IntPtr)
            Dim swf = GetType(Control).Assembly, msg = swf.GetType("System.Windows.Forms.Msg")
            swf.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage", BindingFlags.NonPublic Or BindingFlags.Static, Nothing,
                {GetType(IntPtr), msg, GetType(IntPtr), GetType(IntPtr)}, Nothing).Invoke(Nothing, {mHwnd, [Enum].ToObject(msg, RegisterWindowMessage(name)), IntPtr.Zero, lParam})
        End Sub

        Private Shared Function Fail(ByVal code As UInteger) As Boolean
            mLastError = code
            Return False
        End Function

        Private Shared Function Hex(ByVal s As String) As Byte()
            Dim b(s.Length \ 2 - 1) As Byte
            For i = 0 To b.Length - 1
                b(i) = Convert.ToByte(s.Substring(i * 2, 2), 16)
            Next
            Return b
        End Function

        Public Function FeliCaLibNfcInitialize() As Boolean
            mInit = True
            Return True
        End Function

        ''' <summary>Opens the reader and reads the card it holds from FELICA_CARD.</summary>
        Public Function FeliCaLibNfcOpen(ByVal port_name As String) As Boolean
            If Not mInit Then Return Fail(1)
            Dim s = Environment.GetEnvironmentVariable("FELICA_CARD")
            mCard = If(String.IsNullOrEmpty(s), Nothing, s.Replace(" ", "").Split(","c))
            mBlocks = New List(Of Byte())
            If mCard IsNot Nothing Then
                For i = 2 To mCard.Length - 1
                    mBlocks.Add(Hex(mCard(i)))
                Next
            End If
            mOpen = True
            Return True
        End Function

        Public Function FeliCaLibNfcSetPollCallbackParameters(ByVal hWnd As IntPtr, ByVal find_msg As String, ByVal enable_msg As String) As Boolean
            If Not mOpen Then Return Fail(2)
            mHwnd = hWnd : mFindMsg = find_msg : mEnableMsg = enable_msg
            Return True
        End Function

        Public Function FeliCaLibNfcStartPollMode(ByVal target_device As UInteger) As Boolean
            If Not mOpen Then Return Fail(2)
            mTarget = target_device : mPolling = True
            ' A card of a polled kind is found: the find message carries DEVICE_INFO, target_device (2 NFC-F 212K, 1 NFC-A) and
            ' at 4 the device data: NFC-F's NFCID2 (IDm) at 8 and Pad (PMm) at 16; NFC-A's NFCID1_size at 7 and NFCID1 (UID) at 8.
            Dim felica = mCard IsNot Nothing AndAlso mCard.Length > 1, kind = If(felica, 2UI, 1UI)
            If mCard Is Nothing OrElse (kind And mTarget) = 0 Then Return True
            Marshal.Copy(New Byte(63) {}, 0, mDevInfo, 64)
            Marshal.WriteInt32(mDevInfo, 0, CInt(kind))
            If felica Then
                Marshal.Copy(Hex(mCard(0)), 0, mDevInfo + 12, 8)
                Marshal.Copy(Hex(mCard(1)), 0, mDevInfo + 20, 8)
            Else
                Dim uid = Hex(mCard(0))
                Marshal.WriteByte(mDevInfo, 11, CByte(uid.Length))
                Marshal.Copy(uid, 0, mDevInfo + 12, uid.Length)
            End If
            Post(mFindMsg, mDevInfo)
            Return True
        End Function

        Public Function FeliCaLibNfcStopPollMode() As Boolean
            mPolling = False
            Return True
        End Function

        Public Function FeliCaLibNfcStartDevAccess(ByVal target_number As UInteger) As Boolean
            If mCard Is Nothing Then Return Fail(3)
            mAccess = True
            ' The card is ready for commands.
            Post(mEnableMsg, IntPtr.Zero)
            Return True
        End Function

        Public Function FeliCaLibNfcStopDevAccess(ByVal stop_mode As UInteger) As Boolean
            mAccess = False
            Return True
        End Function

        ''' <summary>Sends one FeliCa command to the card and gives its answer: Polling (0x00), Read (0x06) and Write (0x08) Without Encryption.</summary>
        Public Function FeliCaLibNfcThru(ByVal command_packet_data As Byte(), ByVal command_packet_data_length As UShort,
                                         ByVal response_packet_data As Byte(), ByRef response_packet_data_length As UShort) As Boolean
            If Not mOpen Then Return Fail(2)
            If mCard Is Nothing OrElse mCard.Length < 2 Then Return Fail(3)
            Dim req = command_packet_data, res As New List(Of Byte)
            Select Case req(1)
                Case &H0
                    res.Add(1) : res.AddRange(Hex(mCard(0))) : res.AddRange(Hex(mCard(1)))
                Case &H6, &H8
                    res.Add(CByte(req(1) + 1)) : res.AddRange(Hex(mCard(0)))
                    Dim p = 11 + 2 * req(10), n = req(p), blks As New List(Of Integer)
                    p += 1
                    For k = 1 To n
                        Dim two = (req(p) And &H80) <> 0
                        blks.Add(If(two, req(p + 1), req(p + 1) + 256 * req(p + 2)))
                        p += If(two, 2, 3)
                    Next
                    If blks.Exists(Function(x) x >= mBlocks.Count) Then
                        res.AddRange(New Byte() {1, &HA8})
                    Else
                        res.AddRange(New Byte() {0, 0})
                        If req(1) = &H6 Then res.Add(n)
                        For k = 0 To n - 1
                            If req(1) = &H6 Then res.AddRange(mBlocks(blks(k))) Else Buffer.BlockCopy(req, p + 16 * k, mBlocks(blks(k)), 0, 16)
                        Next
                    End If
                Case Else
                    Return Fail(4)
            End Select
            res.Insert(0, CByte(res.Count + 1))
            res.CopyTo(response_packet_data)
            response_packet_data_length = CUShort(res.Count)
            Return True
        End Function

        Public Function FeliCaLibNfcClose() As Boolean
            mOpen = False : mPolling = False : mAccess = False
            Return True
        End Function

        Public Function FeliCaLibNfcUninitialize() As Boolean
            mInit = False
            Return True
        End Function

        ''' <summary>error_info(0) gets this stand-in's last error: 1 not initialised, 2 not open, 3 no card, 4 command not supported.</summary>
        Public Function FeliCaLibNfcGetLastError(ByVal error_info As UInteger()) As Boolean
            error_info(0) = mLastError
            error_info(1) = 0
            Return True
        End Function
    End Class
End Namespace
