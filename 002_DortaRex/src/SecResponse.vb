Imports System.Runtime.InteropServices

''' <summary>
''' Holds one parsed device reply. The constructor picks a layout from the command category and
''' code and keeps it as an IResponse. Every layout below is a byte-packed image of the reply,
''' with multi-byte fields stored in network order as they arrived.
''' </summary>
Public Class SecResponse
    ''' <summary>
    ''' Common view of every reply layout. Command and Error always read back in host order,
    ''' whatever the order of the stored bytes.
    ''' </summary>
    Public Interface IResponse
        ''' <summary>
        ''' Declared with a setter, so every layout must implement writes as well as reads.
        ''' SecResponse.Command hands out the boxed layout itself. A write made through this
        ''' interface therefore changes that stored box in place, and every later reader sees the
        ''' new value.
        ''' </summary>
        Property Command() As UInt16
        ''' <summary>
        ''' The brackets are needed only because Error is a keyword in the declaration. After a
        ''' member-access dot, callers can write .Error without them. Like Command, it is
        ''' read-write, so each layout must convert in both directions.
        ''' </summary>
        Property [Error]() As UInt16
    End Interface
    ''' <summary>
    ''' These interfaces add no members of their own. They only let callers tell the reply
    ''' category apart when testing the boxed layout held in Command.
    ''' </summary>
    Public Interface IVendorResponse
        Inherits IResponse
    End Interface
    ''' <summary>
    ''' Every structure in the UserCommand region implements this interface, and the constructor's
    ''' User branch stores only those structures. A TypeOf test against IUserResponse therefore
    ''' separates user replies from vendor and certificate ones without consulting CommandType.
    ''' </summary>
    Public Interface IUserResponse
        Inherits IResponse
    End Interface
    ''' <summary>
    ''' Implemented by CertificateResponse and each CertificateResponse_ layout, and the Certificate
    ''' branch stores nothing else. Whenever Command is not Nothing, a TypeOf test for this
    ''' interface agrees with CommandType.Certificate.
    ''' </summary>
    Public Interface ICertificateResponse
        Inherits IResponse
    End Interface

    ''' <summary>
    ''' Turns a reply layout back into its packed byte image. The fields hold network-order
    ''' values, so the bytes come out in wire order; a 4-byte header-only layout gives 4 bytes.
    ''' cmd must not be Nothing, because Marshal.SizeOf needs the instance to find its type.
    ''' </summary>
    Public Shared Function GetBytes(ByVal cmd As IResponse) As Byte()
        ' 構造体のサイズを取得し、byte配列にコピー
        Dim size As Integer = Marshal.SizeOf(cmd)
        ' The block is exactly the marshalled size, so StructureToPtr writes every byte of it
        ' before Copy reads it back. For a CertificateResponse_Pass1 value the block is 12 bytes:
        ' 4 for the header and 8 for ControlKey.
        Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
        ' False because the block is freshly allocated and holds no earlier structure whose
        ' references would need releasing.
        Marshal.StructureToPtr(cmd, ptr, False)
        ' VB array bounds name the last index, so size - 1 gives exactly size elements. A 12-byte
        ' layout fills indices 0 to 11. Every layout declares at least the two UInt16 header
        ' fields, so size is never below 4.
        Dim bytes As Byte() = New Byte(size - 1) {}
        ' Copies exactly the marshalled size. With Pack:=1 that is the plain sum of the field
        ' sizes, with no padding.
        Marshal.Copy(ptr, bytes, 0, size)
        ' Copy has already put every byte into the managed array, which does not refer back to the
        ' unmanaged block. The block can therefore be released before the array is returned.
        Marshal.FreeHGlobal(ptr)
        ' The result holds the private fields in declaration order, as stored, followed by each
        ' ByValArray at its SizeConst length. No property getter runs here, so no SecPort
        ' conversion touches these bytes. A value read by the constructor and passed straight back
        ' therefore reproduces the reply's leading bytes.
        Return bytes
    End Function

    ''' <summary>
    ''' Response用コンストラクタ
    ''' </summary>
    ''' <param name="type">コマンドタイプ</param>
    ''' <param name="cmd">コマンド(Byte配列)</param>
    Sub New(ByVal type As CommandType, ByVal cmd As Byte())
        ' Tracked so the Finally block can tell whether the unmanaged copy is still owned and
        ' must be freed.
        Dim buffer As IntPtr = IntPtr.Zero
        ' Set before any parsing so the category stays known even when Command ends up
        ' Nothing.
        Me.mCommandType = type
        ' Nothing is the result of every failure: a reply shorter than the 4-byte header, a
        ' category with no branch below, or any exception while marshalling. An empty reply
        ' fails every length test and also leaves Nothing.
        Me.mCommand = Nothing

        ' The whole parse is guarded and exceptions never leave the constructor, so callers
        ' must test Command for Nothing instead of catching.
        Try
            ' 子クラスに変換
            buffer = Marshal.AllocHGlobal(cmd.Length * Marshal.SizeOf(GetType(Byte)))
            ' All bytes are copied, but each layout reads only its own prefix from offset 0.
            ' Bytes beyond the chosen layout's size are ignored.
            Marshal.Copy(cmd, 0, buffer, cmd.Length * Marshal.SizeOf(GetType(Byte)))
            ' コマンドタイプで分岐その1
            Select Case type
                ' The category decides which code table the header's Command value is matched
                ' against. The same numeric code may select different layouts in different
                ' categories, so the parse cannot start from the code alone.
                Case CommandType.Certificate
                    ' Every layout is guarded by a length test, so PtrToStructure never reads
                    ' past the copied reply. Under 4 bytes no header fits and Command stays
                    ' Nothing.
                    If cmd.Length >= Marshal.SizeOf(GetType(CertificateResponse)) Then
                        ' PtrToStructure returns a boxed Object, and this assignment unboxes it
                        ' into tmp. tmp.Command is read through the property, so the inner Select
                        ' compares the value returned by SecPort.NetworkToHostOrder, not the raw
                        ' stored field, against the CertificateCommand constants.
                        Dim tmp As CertificateResponse = Marshal.PtrToStructure(buffer, GetType(CertificateResponse))
                        ' The header-only view is kept as the fallback. An unknown code, or a
                        ' reply too short for its code's layout, still yields Command and
                        ' Error, so callers must expect this plain header type as well as the
                        ' specific one.
                        Me.mCommand = tmp
                        ' コマンドコードで分岐その2
                        Select Case tmp.Command
                            ' Each code replaces the header view only when the reply is at
                            ' least as long as that code's layout; otherwise the view set just
                            ' above stays.
                            Case SecCommandBuilder.CertificateCommand.Pass1
                                ' GetchallengeRep1
                                If cmd.Length >= Marshal.SizeOf(GetType(CertificateResponse_Pass1)) Then
                                    ' Each longer layout is read afresh from offset 0 of the same
                                    ' buffer, so its header fields come from the reply bytes again
                                    ' and not from tmp. With 12 bytes or more, this yields the
                                    ' header plus ControlKey from offsets 4 to 11.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(CertificateResponse_Pass1)), CertificateResponse_Pass1)
                                End If
                            ' Pass2 has the same 12-byte shape as Pass1. A Pass2 reply of 4 to 11
                            ' bytes keeps the plain CertificateResponse view and exposes no
                            ' ControlKey at all.
                            Case SecCommandBuilder.CertificateCommand.Pass2
                                ' GetchallengeRep2
                                If cmd.Length >= Marshal.SizeOf(GetType(CertificateResponse_Pass2)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(CertificateResponse_Pass2)), CertificateResponse_Pass2)
                                End If
                            ' This layout is header-only, 4 bytes, the size the outer test already
                            ' required. The length test here therefore always passes, and the only
                            ' change is the concrete type callers will see.
                            Case SecCommandBuilder.CertificateCommand.SetCryptMode
                                ' SetCrptMode
                                If cmd.Length >= Marshal.SizeOf(GetType(CertificateResponse_SetCryptMode)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(CertificateResponse_SetCryptMode)), CertificateResponse_SetCryptMode)
                                End If
                            ' GetCryptMode needs 5 bytes. A 4-byte reply with this code keeps the
                            ' CertificateResponse view. Unboxing Command straight to
                            ' CertificateResponse_GetCryptMode would then throw
                            ' InvalidCastException, so callers test the type before casting.
                            Case SecCommandBuilder.CertificateCommand.GetCryptMode
                                ' GetCrptMode
                                If cmd.Length >= Marshal.SizeOf(GetType(CertificateResponse_GetCryptMode)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(CertificateResponse_GetCryptMode)), CertificateResponse_GetCryptMode)
                                End If
                            ' VendorPass1 repeats Pass1's 12-byte layout. With 4 to 11 bytes the
                            ' CertificateResponse view stays.
                            Case SecCommandBuilder.CertificateCommand.VendorPass1
                                ' GetchallengeVendorRep1
                                If cmd.Length >= Marshal.SizeOf(GetType(CertificateResponse_VendorPass1)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(CertificateResponse_VendorPass1)), CertificateResponse_VendorPass1)
                                End If
                            ' The same 12-byte rule applies to VendorPass2: all eight ControlKey
                            ' bytes at offsets 4 to 11 must be present before this layout replaces
                            ' the header view.
                            Case SecCommandBuilder.CertificateCommand.VendorPass2
                                ' GetchallengeVendorRep2
                                If cmd.Length >= Marshal.SizeOf(GetType(CertificateResponse_VendorPass2)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(CertificateResponse_VendorPass2)), CertificateResponse_VendorPass2)
                                End If
                            ' The type name CertificateResponse_VendorSetCtyptMode is spelled as
                            ' declared further down. The layout is header-only, so once the reply
                            ' has passed the 4-byte outer test this case always replaces the view.
                            Case SecCommandBuilder.CertificateCommand.VendorSetCryptMode
                                ' VendorSetCrptMode
                                If cmd.Length >= Marshal.SizeOf(GetType(CertificateResponse_VendorSetCtyptMode)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(CertificateResponse_VendorSetCtyptMode)), CertificateResponse_VendorSetCtyptMode)
                                End If
                            ' Needs 5 bytes for CryptMode at offset 4. A 4-byte reply leaves the
                            ' CertificateResponse view in place.
                            Case SecCommandBuilder.CertificateCommand.VendorGetCryptMode
                                ' GetVendorAuth
                                If cmd.Length >= Marshal.SizeOf(GetType(CertificateResponse_VendorGetCryptMode)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(CertificateResponse_VendorGetCryptMode)), CertificateResponse_VendorGetCryptMode)
                                End If
                            ' Code 18 is listed after 20. Select Case matches by value, so the
                            ' listing order has no effect here.
                            Case SecCommandBuilder.CertificateCommand.VendorClearCryptMode
                                ' ClearVendorAuth
                                If cmd.Length >= Marshal.SizeOf(GetType(CertificateResponse_VendorClearCryptMode)) Then
                                    ' Header-only, like the set-mode layouts. Reaching this line
                                    ' changes only the boxed type, not the fields available to
                                    ' callers.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(CertificateResponse_VendorClearCryptMode)), CertificateResponse_VendorClearCryptMode)
                                End If
                        End Select
                    End If
                ' The vendor table is matched against the header in the same way as the
                ' certificate table. Here the header is read as VendorResponse, so the fallback
                ' type differs by category even though its 4 bytes are laid out identically.
                Case CommandType.Vendor
                    ' Same scheme as the certificate branch: the header view first, then a
                    ' longer layout chosen by code and reply length.
                    If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse)) Then
                        ' As in the certificate branch, the header is unboxed into tmp. Its
                        ' Command property, not the raw field, chooses the case below.
                        Dim tmp As VendorResponse = Marshal.PtrToStructure(buffer, GetType(VendorResponse))
                        ' Boxing tmp into mCommand stores a copy. Later assignments in the inner
                        ' Select replace that reference and never alter tmp.
                        Me.mCommand = tmp
                        ' コマンドコードで分岐その2
                        Select Case tmp.Command
                            ' Header-only layout of 4 bytes. The test cannot fail once the outer
                            ' one has passed, so a reply with this code always ends as
                            ' VendorResponse_ClearParamAll.
                            Case SecCommandBuilder.VendorCommand.ClearParamAll
                                ' RequestClearParamAll
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_ClearParamAll)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_ClearParamAll)), VendorResponse_ClearParamAll)
                                End If
                            ' The same header-only case: any reply that reaches here becomes
                            ' VendorResponse_ClearCtrlParam, with only Command and Error to read.
                            Case SecCommandBuilder.VendorCommand.ClearCtrlParam
                                ' ClearCtrlParam
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_ClearCtrlParam)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_ClearCtrlParam)), VendorResponse_ClearCtrlParam)
                                End If
                            ' Header-only, 4 bytes. The result differs from tmp only in its
                            ' concrete type, which is what a caller's type test sees.
                            Case SecCommandBuilder.VendorCommand.ClearUserLog
                                ' RequestClearUserLog
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_ClearUserLog)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_ClearUserLog)), VendorResponse_ClearUserLog)
                                End If
                            ' Header-only as well, so the replacement always happens once the
                            ' outer 4-byte test has passed.
                            Case SecCommandBuilder.VendorCommand.ClearUserIdAll
                                ' RequestClearUserIdAll
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_ClearUserIdAll)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_ClearUserIdAll)), VendorResponse_ClearUserIdAll)
                                End If
                            ' Header-only, 4 bytes. The layout for this reply has no serial field,
                            ' unlike the GetSerialNumber case below.
                            Case SecCommandBuilder.VendorCommand.SetSerialNumber
                                ' RequestSetSerialNumber
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_SetSerialNumber)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_SetSerialNumber)), VendorResponse_SetSerialNumber)
                                End If
                            ' Code 5 needs 20 bytes: the header plus the 16-byte SerialNumber.
                            Case SecCommandBuilder.VendorCommand.GetSerialNumber
                                ' With 4 to 19 bytes the VendorResponse view stays and no
                                ' SerialNumber array is available. With 20 or more, all 16 serial
                                ' bytes from offsets 4 to 19 are filled.
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetSerialNumber)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetSerialNumber)), VendorResponse_GetSerialNumber)
                                End If
                            ' Header-only, 4 bytes, so this always replaces the header view.
                            Case SecCommandBuilder.VendorCommand.SetDateAndTime
                                ' RequestSetDateAndTime
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_SetDateAndTime)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_SetDateAndTime)), VendorResponse_SetDateAndTime)
                                End If
                            ' Needs 8 bytes for DateTimeCount at offsets 4 to 7. A reply of 4 to 7
                            ' bytes keeps the VendorResponse view.
                            Case SecCommandBuilder.VendorCommand.GetDateAndTime
                                ' RequestGetDateAndTime
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetDateAndTime)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetDateAndTime)), VendorResponse_GetDateAndTime)
                                End If
                            ' Codes with a numbered successor try the longest layout first and
                            ' fall back to shorter ones. The order matters: a long reply is
                            ' also long enough for the short layout, so testing the short one
                            ' first would always match and drop the extra fields. An 8-byte or
                            ' longer reply gives OpenKey2, and 4 to 7 bytes give OpenKey.
                            Case SecCommandBuilder.VendorCommand.OpenKey
                                ' OpenKey2
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_OpenKey2)) Then
                                    ' The 8-byte layout adds ChargeTime and ChargeVoltage. Because
                                    ' this test runs first, an 8-byte reply is never reported as
                                    ' the shorter OpenKey.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_OpenKey2)), VendorResponse_OpenKey2)
                                Else
                                    ' Reached only with 4 to 7 bytes, since the outer test already
                                    ' required 4 and the test above rejected 8 or more.
                                    If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_OpenKey)) Then
                                        ' OpenKey is header-only, so the inner test always passes
                                        ' here. A reply of 4 to 7 bytes with this code ends as
                                        ' VendorResponse_OpenKey, never as the plain
                                        ' VendorResponse.
                                        Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_OpenKey)), VendorResponse_OpenKey)
                                    End If
                                End If
                            ' 8 or more bytes give CloseKey2, and 4 to 7 bytes give CloseKey.
                            Case SecCommandBuilder.VendorCommand.CloseKey
                                ' CloseKey2
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_CloseKey2)) Then
                                    ' The same two-step choice as OpenKey. Eight or more bytes
                                    ' read ChargeTime from offsets 4 and 5 and ChargeVoltage from
                                    ' 6 and 7.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_CloseKey2)), VendorResponse_CloseKey2)
                                Else
                                    ' Reached with 4 to 7 bytes.
                                    If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_CloseKey)) Then
                                        ' CloseKey is header-only, so with 4 to 7 bytes it always
                                        ' replaces the header view.
                                        Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_CloseKey)), VendorResponse_CloseKey)
                                    End If
                                End If
                            ' 34 or more bytes give GetVersion2, 24 to 33 give GetVersion, and
                            ' fewer leave only the header view.
                            Case SecCommandBuilder.VendorCommand.GetVersion
                                ' GetVersion2
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetVersion2)) Then
                                    ' At 34 bytes the extra VersionLateral bytes at offsets 24 to
                                    ' 33 are present. A reply of 34 or more bytes is never tested
                                    ' against the 24-byte layout.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetVersion2)), VendorResponse_GetVersion2)
                                Else
                                    ' Reached with 4 to 33 bytes. Only 24 or more satisfy the
                                    ' shorter layout.
                                    If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetVersion)) Then
                                        ' For a 30-byte reply this reads offsets 0 to 23 and
                                        ' ignores the six bytes after them.
                                        Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetVersion)), VendorResponse_GetVersion)
                                    End If
                                End If
                            ' 54 or more bytes give GetCardInfo2, 43 to 53 give GetCardInfo,
                            ' and fewer leave only the header view.
                            Case SecCommandBuilder.VendorCommand.GetCardInfo
                                ' GetCardInfo2
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetCardInfo2)) Then
                                    ' Fifty-four bytes cover FirmoIdLength and the 10 FirmoId
                                    ' bytes. A 53-byte reply falls through to the shorter layout.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetCardInfo2)), VendorResponse_GetCardInfo2)
                                Else
                                    ' Reached with 4 to 53 bytes.
                                    If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetCardInfo)) Then
                                        ' For a 50-byte reply this reads the first 43 bytes,
                                        ' ending with Snr at offsets 39 to 42, and ignores the
                                        ' remaining 7.
                                        Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetCardInfo)), VendorResponse_GetCardInfo)
                                    End If
                                End If
                            ' Needs 6 bytes for SwitchStatus at offsets 4 and 5. A 4- or 5-byte
                            ' reply keeps the VendorResponse view.
                            Case SecCommandBuilder.VendorCommand.Status
                                ' GetStatus
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_Status)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_Status)), VendorResponse_Status)
                                End If
                            ' Header-only, so the replacement always happens here.
                            Case SecCommandBuilder.VendorCommand.ClearRegist
                                ' RequestClearRegist
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_ClearRegist)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_ClearRegist)), VendorResponse_ClearRegist)
                                End If
                            ' Needs 5 bytes for the single Number byte at offset 4.
                            Case SecCommandBuilder.VendorCommand.SetFelicaCustomIdParam
                                ' RequestSetFelicaCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_SetFelicaCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_SetFelicaCustomId)), VendorResponse_SetFelicaCustomId)
                                End If
                            ' Needs 10 bytes. A reply of 5 to 9 bytes is not read as a partial
                            ' layout; it keeps the 4-byte header view, so even Number is
                            ' unavailable.
                            Case SecCommandBuilder.VendorCommand.GetFelicaCustomIdParam
                                ' GetFelicaCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetFelicaCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetFelicaCustomId)), VendorResponse_GetFelicaCustomId)
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.VendorCommand.ClearFelicaCustomIdParam
                                ' ClearFelicaCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_ClearFelicaCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_ClearFelicaCustomId)), VendorResponse_ClearFelicaCustomId)
                                End If
                            ' Header-only, 4 bytes. The layout for this reply returns no Id,
                            ' unlike the GetUserId case.
                            Case SecCommandBuilder.VendorCommand.SetUserId
                                ' SetUserId
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_SetUserId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_SetUserId)), VendorResponse_SetUserId)
                                End If
                            ' 37 or more bytes give GetUserId2, 21 to 36 give GetUserId, and
                            ' fewer leave only the header view.
                            Case SecCommandBuilder.VendorCommand.GetUserId
                                'GetUserId2
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetUserId2)) Then
                                    ' Thirty-seven bytes are needed because the size counts the 14
                                    ' Reserved bytes. A 23-byte reply that stops right after
                                    ' IdMode still falls back to GetUserId.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetUserId2)), VendorResponse_GetUserId2)
                                Else
                                    ' Reached with 4 to 36 bytes.
                                    If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetUserId)) Then
                                        ' Reads Last at offset 4 and the 16 Id bytes at offsets 5
                                        ' to 20. Anything after offset 20 is ignored.
                                        Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetUserId)), VendorResponse_GetUserId)
                                    End If
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.VendorCommand.ClearUserId
                                ' ClearUserId
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_ClearUserId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_ClearUserId)), VendorResponse_ClearUserId)
                                End If
                            ' Three steps, longest first. 38 or more bytes give GetVendorLog3,
                            ' 36 or 37 give GetVendorLog2, 32 to 35 give GetVendorLog, and
                            ' under 32 leave the header view.
                            Case SecCommandBuilder.VendorCommand.GetVendorLog
                                'GetVendorLog3
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetVendorLog3)) Then
                                    ' Thirty-eight bytes bring CardReadVoltage at offsets 36 and
                                    ' 37 into the layout.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetVendorLog3)), VendorResponse_GetVendorLog3)
                                Else
                                    ' Reached with 4 to 37 bytes, of which only 36 or 37 pass this
                                    ' test.
                                    If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetVendorLog2)) Then
                                        ' A 37-byte reply lands here. Its last byte lies past the
                                        ' 36-byte layout and is ignored.
                                        Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetVendorLog2)), VendorResponse_GetVendorLog2)
                                    Else
                                        ' Reached with 4 to 35 bytes.
                                        If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetVendorLog)) Then
                                            ' For a 34-byte reply this reads the first 32 bytes
                                            ' and ignores the two after them.
                                            Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetVendorLog)), VendorResponse_GetVendorLog)
                                        End If
                                    End If
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.VendorCommand.ClearVendorLog
                                ' ClearVendorLog
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_ClearVendorLog)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_ClearVendorLog)), VendorResponse_ClearVendorLog)
                                End If
                            ' Needs 5 bytes for the single Number byte at offset 4.
                            Case SecCommandBuilder.VendorCommand.SetMifareCustomId
                                ' SetMifareCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_SetMifareCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_SetMifareCustomId)), VendorResponse_SetMifareCustomId)
                                End If
                            ' Needs 15 bytes, the last six being AuthKey at offsets 9 to 14.
                            ' Anything shorter keeps the header view.
                            Case SecCommandBuilder.VendorCommand.GetMifareCustomId
                                ' GetMifareCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetMifareCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetMifareCustomId)), VendorResponse_GetMifareCustomId)
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.VendorCommand.ClearMifareCustomId
                                ' ClearMifareCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_ClearMifareCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_ClearMifareCustomId)), VendorResponse_ClearMifareCustomId)
                                End If
                            ' Header-only, 4 bytes, so this reply exposes only Command and Error.
                            Case SecCommandBuilder.VendorCommand.UpdateFirmware
                                ' UpdateFirmware
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_UpdateFirmware)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_UpdateFirmware)), VendorResponse_UpdateFirmware)
                                End If
                            ' SetParam needs 6 bytes and GetParam needs 10.
                            Case SecCommandBuilder.VendorCommand.SetParam
                                ' SetParam
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_SetParam)) Then
                                    ' Here Number is a UInt16 at offsets 4 and 5, unlike the
                                    ' one-byte Number of the custom-id replies, so this layout
                                    ' needs 6 bytes.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_SetParam)), VendorResponse_SetParam)
                                End If
                            ' Needs 10 bytes. A 6-byte reply with this code is not read with the
                            ' SetParam shape; it keeps the VendorResponse view.
                            Case SecCommandBuilder.VendorCommand.GetParam
                                ' GetParam
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_GetParam)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_GetParam)), VendorResponse_GetParam)
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.VendorCommand.TestLed
                                ' TestLed
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_TestLed)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_TestLed)), VendorResponse_TestLed)
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.VendorCommand.TestBuzzer
                                ' TestBuzzer
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_TestBuzzer)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_TestBuzzer)), VendorResponse_TestBuzzer)
                                End If
                            ' Needs 34 bytes for the 30-byte LateralCommand array. With fewer
                            ' bytes, none of the payload is exposed.
                            Case SecCommandBuilder.VendorCommand.LateralCommand
                                ' LateralCommand
                                If cmd.Length >= Marshal.SizeOf(GetType(VendorResponse_LateralCommand)) Then
                                    ' The 30 payload bytes are copied into a new array as they
                                    ' are, with no byte-order conversion.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(VendorResponse_LateralCommand)), VendorResponse_LateralCommand)
                                End If
                        End Select
                    End If
                Case CommandType.User
                    ' User branch. It uses the same scheme with its own code table; for
                    ' example, code 0 is a status reply here but ClearParamAll in the vendor
                    ' branch.
                    If cmd.Length >= Marshal.SizeOf(GetType(UserResponse)) Then
                        ' Read as UserResponse even though its 4 bytes are shaped like a
                        ' VendorResponse header. The fallback type alone therefore tells callers
                        ' which table applied.
                        Dim tmp As UserResponse = Marshal.PtrToStructure(buffer, GetType(UserResponse))
                        ' As in the other branches, this boxed copy stays the result unless a case
                        ' below replaces it.
                        Me.mCommand = tmp
                        ' コマンドコードで分岐その2
                        Select Case tmp.Command
                            ' Needs 6 bytes for Status at offsets 4 and 5. A 4- or 5-byte reply
                            ' keeps the UserResponse view.
                            Case SecCommandBuilder.UserCommand.Status
                                ' RequestStatus
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_Status)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_Status)), UserResponse_Status)
                                End If
                            ' Header-only, 4 bytes, so the replacement always happens here.
                            Case SecCommandBuilder.UserCommand.SetDateAndTime
                                ' SetDateAndTime
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_SetDateAndTime)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_SetDateAndTime)), UserResponse_SetDateAndTime)
                                End If
                            ' Needs 8 bytes for DateTimeCount at offsets 4 to 7.
                            Case SecCommandBuilder.UserCommand.GetDateAndTime
                                ' RequestGetDateAndTime
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetDateAndTime)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetDateAndTime)), UserResponse_GetDateAndTime)
                                End If
                            ' 38 or more bytes give GetUserLog3, 36 or 37 give GetUserLog2, 32
                            ' to 35 give GetUserLog, and fewer leave the header view.
                            Case SecCommandBuilder.UserCommand.GetUserLog
                                ' GetUserLog3
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetUserLog3)) Then
                                    ' Thirty-eight bytes add CardReadVoltage at offsets 36 and 37
                                    ' to the 36-byte layout.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetUserLog3)), UserResponse_GetUserLog3)
                                Else
                                    ' Reached with 4 to 37 bytes.
                                    If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetUserLog2)) Then
                                        ' A 37-byte reply lands here; its last byte lies past the
                                        ' 36-byte layout and is ignored.
                                        Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetUserLog2)), UserResponse_GetUserLog2)
                                    Else
                                        ' Reached with 4 to 35 bytes.
                                        If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetUserLog)) Then
                                            ' For 32 to 35 bytes this reads LogDate through
                                            ' CloseChargeTime. Fewer than 32 keep the UserResponse
                                            ' view.
                                            Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetUserLog)), UserResponse_GetUserLog)
                                        End If
                                    End If
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.UserCommand.ClearUserLog
                                ' ClearUserLog
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_ClearUserLog)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_ClearUserLog)), UserResponse_ClearUserLog)
                                End If
                            ' Needs 5 bytes for Number at offset 4.
                            Case SecCommandBuilder.UserCommand.SetFelicaCustomId
                                ' SetFelicaCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_SetFelicaCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_SetFelicaCustomId)), UserResponse_SetFelicaCustomId)
                                End If
                            ' Needs 10 bytes. With 5 to 9 the header view stays, so Number is not
                            ' exposed on its own.
                            Case SecCommandBuilder.UserCommand.GetFelicaCustomId
                                ' GetFelicaCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetFelicaCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetFelicaCustomId)), UserResponse_GetFelicaCustomId)
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.UserCommand.ClearFelicaCustomId
                                ' ClearFelicaCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_ClearFelicaCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_ClearFelicaCustomId)), UserResponse_ClearFelicaCustomId)
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.UserCommand.ClearParam
                                ' ClearParam
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_ClearParam)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_ClearParam)), UserResponse_ClearParam)
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.UserCommand.SetUserId
                                ' SetUserId
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_SetUserId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_SetUserId)), UserResponse_SetUserId)
                                End If
                            ' 37 or more bytes give GetUserId2, 21 to 36 give GetUserId.
                            Case SecCommandBuilder.UserCommand.GetUserId
                                ' GetUserId2
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetUserId2)) Then
                                    ' The 37-byte test counts Reserved, so a 23-byte reply that
                                    ' includes IdSize and IdMode still becomes only GetUserId.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetUserId2)), UserResponse_GetUserId2)
                                Else
                                    ' Reached with 4 to 36 bytes.
                                    If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetUserId)) Then
                                        ' Reads offsets 0 to 20. IdSize and IdMode, even if
                                        ' present, are ignored.
                                        Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetUserId)), UserResponse_GetUserId)
                                    End If
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.UserCommand.ClearUserId
                                ' ClearUserId
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_ClearUserId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_ClearUserId)), UserResponse_ClearUserId)
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.UserCommand.ClearUserIdAll
                                ' ClearUserIdAll
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_ClearUserIdAll)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_ClearUserIdAll)), UserResponse_ClearUserIdAll)
                                End If
                            ' Needs 20 bytes for the 16 serial bytes at offsets 4 to 19.
                            Case SecCommandBuilder.UserCommand.GetSerialNumber
                                ' GetSerialNumber
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetSerialNumber)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetSerialNumber)), UserResponse_GetSerialNumber)
                                End If
                            ' 54 or more bytes give GetCardInfo2, 43 to 53 give GetCardInfo.
                            Case SecCommandBuilder.UserCommand.GetCardInfo
                                ' GetCardInfo2
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetCardInfo2)) Then
                                    ' Fifty-four bytes or more select the longer layout, with
                                    ' FirmoIdLength at 43 and FirmoId at 44 to 53.
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetCardInfo2)), UserResponse_GetCardInfo2)
                                Else
                                    ' Reached with 4 to 53 bytes.
                                    If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetCardInfo)) Then
                                        ' Reads offsets 0 to 42, ending with Snr at offsets 39 to
                                        ' 42.
                                        Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetCardInfo)), UserResponse_GetCardInfo)
                                    End If
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.UserCommand.ClearRegist
                                ' ClearRegist
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_ClearRegist)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_ClearRegist)), UserResponse_ClearRegist)
                                End If
                            ' Needs 5 bytes for the single Number byte.
                            Case SecCommandBuilder.UserCommand.SetMifareCustomId
                                ' SetMifareCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_SetMifareCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_SetMifareCustomId)), UserResponse_SetMifareCustomId)
                                End If
                            ' Needs 15 bytes, ending with the six AuthKey bytes at offsets 9 to
                            ' 14.
                            Case SecCommandBuilder.UserCommand.GetMifareCustomId
                                ' GetMifareCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetMifareCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetMifareCustomId)), UserResponse_GetMifareCustomId)
                                End If
                            ' Header-only, 4 bytes.
                            Case SecCommandBuilder.UserCommand.ClearMifareCustomId
                                ' ClearMifareCustomId
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_ClearMifareCustomId)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_ClearMifareCustomId)), UserResponse_ClearMifareCustomId)
                                End If
                            ' Needs 6 bytes for the two-byte Number at offsets 4 and 5.
                            Case SecCommandBuilder.UserCommand.SetParam
                                ' SetParam
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_SetParam)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_SetParam)), UserResponse_SetParam)
                                End If
                            ' Needs 10 bytes, with ParamData occupying offsets 6 to 9.
                            Case SecCommandBuilder.UserCommand.GetParam
                                ' GetParam
                                If cmd.Length >= Marshal.SizeOf(GetType(UserResponse_GetParam)) Then
                                    Me.mCommand = CType(Marshal.PtrToStructure(buffer, GetType(UserResponse_GetParam)), UserResponse_GetParam)
                                End If
                        End Select
                    End If
            End Select
            ' Freed here on the normal path, and the pointer is cleared right after so Finally
            ' does not free the same block a second time.
            Marshal.FreeHGlobal(buffer)
            buffer = IntPtr.Zero
        Catch ex As Exception
            ' Any failure discards a layout that may already have been set, so a partly parsed
            ' reply is never exposed.
            Me.mCommand = Nothing
        Finally
            ' Reached with a live block only when an exception skipped the normal free. Zero
            ' means nothing is owned, either because it was freed above or because it was
            ' never allocated.
            If buffer <> IntPtr.Zero Then
                ' On the failure path the Catch block has already set mCommand to Nothing before
                ' this runs, so the unmanaged copy is released after the result has been
                ' discarded.
                Marshal.FreeHGlobal(buffer)
                buffer = IntPtr.Zero
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Boxed copy of the chosen layout, or Nothing after a failure. Callers cast it to the
    ''' concrete structure, whose type depends on the category, the code and the reply length.
    ''' </summary>
    Private mCommand As IResponse
    ''' <summary>
    ''' Returns the stored reference, not a copy. Setting Command or Error through it changes the
    ''' value later callers see. Casting it to the concrete structure unboxes a separate copy, and
    ''' writes to that copy do not reach the stored layout.
    ''' </summary>
    Public ReadOnly Property Command() As IResponse
        Get
            Return Me.mCommand
        End Get
    End Property

    ''' <summary>
    ''' Written only by the constructor, so it stays fixed for the object's lifetime.
    ''' </summary>
    Private mCommandType As CommandType

    ''' <summary>
    ''' Reports the category exactly as it was passed in, whether or not parsing succeeded. It stays
    ''' meaningful when Command is Nothing.
    ''' </summary>
    Public ReadOnly Property CommandType() As CommandType
        Get
            Return Me.mCommandType
        End Get
    End Property



#Region "RESPONSE構造体"


    ' REQ_CERTIFICATE用のResponse構造体
    ' 認証コマンドのデータフォーマットは、IFコマンドのデータフォーマットが流用されます。
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateResponse
        Implements ICertificateResponse
        ''' <summary>
        ''' Header shared by every reply: Command at offset 0, then Error at offset 2, two
        ''' UInt16 values for 4 bytes in all with Pack:=1. The field order is the wire order.
        ''' The private fields keep the bytes as received in network order, and the properties
        ''' convert on every access.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The getter converts on each read and the setter converts back. A value set and then
        ''' read comes back unchanged, while the stored field and GetBytes keep wire order.
        ''' </summary>
        Public Property Command() As UInt16 Implements ICertificateResponse.Command
            Get
                ' The stored field passes through SecPort.NetworkToHostOrder on each read, and
                ' reading never alters it, so repeated reads agree. The constructor's Select Case
                ' statements depend on this getter, not on mCommand directly.
                Return SecPort.NetworkToHostOrder(Me.mCommand)
            End Get
            Set(ByVal value As UInt16)
                ' Stores the result of SecPort.HostToNetworkOrder, keeping mCommand in the same
                ' order as the bytes PtrToStructure copied in. GetBytes therefore emits the wire
                ' form even after a write.
                Me.mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Declared second, so LayoutKind.Sequential places it right after mCommand. Swapping the
        ''' two declarations would swap Command and Error for every reply read through this layout.
        ''' </summary>
        Private mError As UInt16
        ''' <summary>
        ''' Uses the same read and write scheme as Command, applied to the bytes at offsets 2 and 3.
        ''' </summary>
        Public Property [Error]() As UInt16 Implements ICertificateResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_CERTIFICATE(0x00000000)用Response構造体
    ' GetchallengeRep1
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateResponse_Pass1
        Implements ICertificateResponse
        ''' <summary>
        ''' 12 bytes: the header, then ControlKey at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Repeats the accessor pair from CertificateResponse because structures cannot inherit
        ''' fields, so each layout carries its own copy of the header.
        ''' </summary>
        Public Property Command() As UInt16 Implements ICertificateResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Sits at offsets 2 and 3, directly before ControlKey, so ControlKey starts at offset 4.
        ''' </summary>
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements ICertificateResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Marshals as exactly 8 inline bytes; after parsing, the array always has 8 elements.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public ControlKey() As Byte
    End Structure

    ' REQ_CERTIFICATE(0x00010000)用Response構造体
    ' GetchallengeRep2
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateResponse_Pass2
        Implements ICertificateResponse
        ''' <summary>
        ''' 12 bytes, the same layout as CertificateResponse_Pass1.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The same header accessors as Pass1. Because the layouts match, a Pass2 reply differs
        ''' from Pass1 only in the Command value and the concrete type.
        ''' </summary>
        Public Property Command() As UInt16 Implements ICertificateResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements ICertificateResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' ControlKey occupies offsets 4 to 11. Only the UInt16 and UInt32 fields go through
        ''' SecPort, so these bytes keep the order in which they were copied.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public ControlKey() As Byte
    End Structure

    ' REQ_CERTIFICATE(0x00020000)用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateResponse_SetCryptMode
        Implements ICertificateResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Header-only, so Marshal.SizeOf for this layout is 4, the same as the outer length test
        ''' in the constructor.
        ''' </summary>
        Public Property Command() As UInt16 Implements ICertificateResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements ICertificateResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_CERTIFICATE(0x00030000)用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateResponse_GetCryptMode
        Implements ICertificateResponse
        ''' <summary>
        ''' 5 bytes: the header, then CryptMode as the single byte at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Shares the 4-byte header with the other certificate layouts. Only the trailing CryptMode
        ''' byte sets it apart.
        ''' </summary>
        Public Property Command() As UInt16 Implements ICertificateResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements ICertificateResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' A single byte has no byte order, so CryptMode is a public field with no conversion. It
        ''' sits at offset 4 and makes the layout 5 bytes.
        ''' </summary>
        Public CryptMode As Byte
    End Structure

    ' VendorKey対応
    ' REQ_CERTIFICATE(0x00100000)用Response構造体
    ' GetchallengeVendorRep1
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateResponse_VendorPass1
        Implements ICertificateResponse
        ''' <summary>
        ''' 12 bytes, the same layout as CertificateResponse_Pass1.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Identical header handling to Pass1. Only the Command value that selects it differs.
        ''' </summary>
        Public Property Command() As UInt16 Implements ICertificateResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements ICertificateResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' The same 8-byte ControlKey at offsets 4 to 11 as in the non-vendor pass layouts.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public ControlKey() As Byte
    End Structure

    ' REQ_CERTIFICATE(0x00110000)用Response構造体
    ' GetchallengeVendorRep2
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateResponse_VendorPass2
        Implements ICertificateResponse
        ''' <summary>
        ''' 12 bytes, the same layout as CertificateResponse_Pass1.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Header accessors as in every layout: read through NetworkToHostOrder, write through
        ''' HostToNetworkOrder.
        ''' </summary>
        Public Property Command() As UInt16 Implements ICertificateResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements ICertificateResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' ControlKey again fills offsets 4 to 11. A reply shorter than 12 bytes never reaches this
        ''' layout, so the array, once parsed, has all 8 entries.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public ControlKey() As Byte
    End Structure

    ' REQ_CERTIFICATE(0x00130000)用Response構造体
    ' VendorSetCrptMode
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateResponse_VendorSetCtyptMode
        Implements ICertificateResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Header-only, so Marshal.SizeOf gives 4 and GetBytes on this layout returns just Command
        ''' and Error in stored order.
        ''' </summary>
        Public Property Command() As UInt16 Implements ICertificateResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements ICertificateResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_CERTIFICATE(0x00140000)用Response構造体
    ' GetVendorAuth
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateResponse_VendorGetCryptMode
        Implements ICertificateResponse
        ''' <summary>
        ''' 5 bytes with CryptMode at offset 4, like CertificateResponse_GetCryptMode.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The same header pair as the non-vendor GetCryptMode layout.
        ''' </summary>
        Public Property Command() As UInt16 Implements ICertificateResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements ICertificateResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' The single CryptMode byte at offset 4, copied without conversion.
        ''' </summary>
        Public CryptMode As Byte
    End Structure

    ' REQ_CERTIFICATE(0x00120000)用Response構造体
    ' ClearVendorAuth
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateResponse_VendorClearCryptMode
        Implements ICertificateResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Header-only, 4 bytes. It carries no field beyond Command and Error.
        ''' </summary>
        Public Property Command() As UInt16 Implements ICertificateResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements ICertificateResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

    End Structure

#Region "VendorCommand"
    ' VendorCommand用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse
        Implements IVendorResponse
        ''' <summary>
        ''' Header-only view for vendor replies, 4 bytes. It is the fallback layout when the
        ''' code is unknown or the reply is too short for its code.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Read by the constructor through tmp.Command to choose the vendor case, so this getter's
        ''' result, not the raw field, is what is compared.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                ' The raw mCommand is left as stored. Only the returned copy is converted.
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_CLEAR_PARAM_ALL用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_ClearParamAll
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes: mCommand at offsets 0 and 1, mError at 2 and 3. The constructor
        ''' stores this layout for its code whenever the outer 4-byte test has passed.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_CLEAR_CTRL_PARAM用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_ClearCtrlParam
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes. Like ClearParamAll, the constructor's length test for it can never
        ''' fail once the header fits.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_CLEAR_USER_LOG用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_ClearUserLog
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes, the same byte shape as VendorResponse. Only the concrete type
        ''' differs.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_CLEAR_USER_ID_ALL用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_ClearUserIdAll
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_SET_SERIAL_NUMBER用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_SetSerialNumber
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes. No serial field is declared, so GetBytes on this layout yields
        ''' just the header.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_GET_SERIAL_NUMBER用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetSerialNumber
        Implements IVendorResponse
        ''' <summary>
        ''' 20 bytes: the header, then SerialNumber as 16 bytes at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header accessors precede the 16-byte SerialNumber, which starts at offset 4.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' SerialNumber is kept as raw bytes. Any text decoding or trimming is left to the caller.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public SerialNumber() As Byte
    End Structure

    ' REQ_OPEN_KEY用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_OpenKey
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes. It is also the target of the widening conversion from
        ''' VendorResponse_OpenKey2.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Header-only; the constructor selects it for 4 to 7-byte OpenKey replies.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure
    ' REQ_OPEN_KEY用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_OpenKey2
        Implements IVendorResponse
        ''' <summary>
        ''' 8 bytes: the header, ChargeTime at offset 4 and ChargeVoltage at offset 6. Its first
        ''' 4 bytes match VendorResponse_OpenKey exactly, and the conversion below depends on
        ''' that.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header matches VendorResponse_OpenKey field for field, which is what lets the
        ''' conversion below reuse the first 4 bytes.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Fields alone decide the layout. The property that follows adds no bytes, so mChargeTime
        ''' directly follows mError at offset 4.
        ''' </summary>
        Private mChargeTime As UInt16
        ''' <summary>
        ''' Converted like the header: read through NetworkToHostOrder, written through
        ''' HostToNetworkOrder.
        ''' </summary>
        Public Property ChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' Occupies offsets 6 and 7, the last two bytes of the 8-byte layout.
        ''' </summary>
        Private mChargeVoltage As UInt16
        ''' <summary>
        ''' Same conversion pair as ChargeTime, applied to offsets 6 and 7.
        ''' </summary>
        Public Property ChargeVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mChargeVoltage)
            End Get
            Set(ByVal value As UInt16)
                mChargeVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' Marshals all 8 bytes and reads the first 4 back as OpenKey. The header carries over,
        ''' and ChargeTime and ChargeVoltage are dropped. This holds only while OpenKey stays an
        ''' exact prefix of this layout. Raw field bytes are copied, so no byte-order conversion
        ''' is applied on the way.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As VendorResponse_OpenKey2) As VendorResponse_OpenKey
            ' ret is assigned from PtrToStructure before it is returned, so its default value
            ' never reaches the caller.
            Dim ret As VendorResponse_OpenKey
            ' Marshal.SizeOf(obj) boxes obj and reports the full 8-byte size of OpenKey2, not the
            ' 4 bytes of the target, so the whole source fits in the block.
            Dim size As Integer = Marshal.SizeOf(obj)
            ' An 8-byte block holds the complete source image before it is reread as the shorter
            ' structure.
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' False because the block is newly allocated.
            Marshal.StructureToPtr(obj, ptr, False)
            ' PtrToStructure reads only as many bytes as VendorResponse_OpenKey marshals, 4, from
            ' the start of the block. The trailing ChargeTime and ChargeVoltage bytes are never
            ' read.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(VendorResponse_OpenKey)), VendorResponse_OpenKey)
            ' The result is a separate copy, so the block can be freed at once.
            Marshal.FreeHGlobal(ptr)
            ' Being Widening, this operator also applies implicitly, so an OpenKey2 value can be
            ' assigned straight to a VendorResponse_OpenKey variable without CType.
            Return ret
        End Operator

    End Structure


    ' REQ_CLOSE_KEY用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_CloseKey
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes. It is also the target of the widening conversion from
        ''' VendorResponse_CloseKey2.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Header-only; the constructor selects it for 4 to 7-byte CloseKey replies.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure
    ' REQ_CLOSE_KEY用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_CloseKey2
        Implements IVendorResponse
        ''' <summary>
        ''' 8 bytes, laid out like VendorResponse_OpenKey2: ChargeTime at offset 4 and
        ''' ChargeVoltage at offset 6.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header matches VendorResponse_CloseKey exactly, which the conversion below relies
        ''' on.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Starts at offset 4, right after mError, since the property adds no storage.
        ''' </summary>
        Private mChargeTime As UInt16
        Public Property ChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' Occupies offsets 6 and 7.
        ''' </summary>
        Private mChargeVoltage As UInt16
        Public Property ChargeVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mChargeVoltage)
            End Get
            Set(ByVal value As UInt16)
                mChargeVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' Same prefix rule as OpenKey2: the 8 bytes are marshalled and the first 4 are read
        ''' back as CloseKey, dropping ChargeTime and ChargeVoltage.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As VendorResponse_CloseKey2) As VendorResponse_CloseKey
            ' Assigned from PtrToStructure below before being returned.
            Dim ret As VendorResponse_CloseKey
            ' The boxed source reports 8 bytes, the full CloseKey2 size.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' Writes all 8 stored bytes, with no SecPort conversion, into the new block.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Reads back the first 4 bytes only, as many as CloseKey marshals.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(VendorResponse_CloseKey)), VendorResponse_CloseKey)
            ' The returned structure does not refer to the block, so it can be freed here.
            Marshal.FreeHGlobal(ptr)
            ' Implicit assignment from CloseKey2 to CloseKey goes through this operator as well.
            Return ret
        End Operator

    End Structure


    ' REQ_GET_VERSION用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetVersion
        Implements IVendorResponse
        ''' <summary>
        ''' 24 bytes: the header, then three UInt16 version numbers at offsets 4, 6 and 8,
        ''' VersionBios (8 bytes) at 10, and VersionPic (6 bytes) at 18.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Shares the header with every vendor layout. The version fields start at offset 4.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' VersionMajor at offsets 4 and 5, VersionMinor at 6 and 7, VersionRevision at 8 and 9.
        ''' Each is converted separately through SecPort.
        ''' </summary>
        Private mVersionMajor As UInt16
        Public Property VersionMajor() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mVersionMajor)
            End Get
            Set(ByVal value As UInt16)
                mVersionMajor = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 6 and 7.
        ''' </summary>
        Private mVersionMinor As UInt16
        Public Property VersionMinor() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mVersionMinor)
            End Get
            Set(ByVal value As UInt16)
                mVersionMinor = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 8 and 9, the last converted field before the byte arrays.
        ''' </summary>
        Private mVersionRevision As UInt16
        Public Property VersionRevision() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mVersionRevision)
            End Get
            Set(ByVal value As UInt16)
                mVersionRevision = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' The byte arrays always marshal at their full SizeConst length, so their sizes fix
        ''' the offsets of everything after them.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public VersionBios() As Byte
        ''' <summary>
        ''' VersionPic follows VersionBios at offset 18 and ends at 23, the last byte of the 24-byte
        ''' layout.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)> _
        Public VersionPic() As Byte
    End Structure
    ' REQ_GET_VERSION2用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetVersion2
        Implements IVendorResponse
        ''' <summary>
        ''' 34 bytes: GetVersion's 24 bytes unchanged, plus VersionLateral (10 bytes) at offset
        ''' 24.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The first 24 bytes repeat GetVersion exactly, which lets the widening conversion below
        ''' drop the tail.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Same offsets as in GetVersion: 4 and 5.
        ''' </summary>
        Private mVersionMajor As UInt16
        Public Property VersionMajor() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mVersionMajor)
            End Get
            Set(ByVal value As UInt16)
                mVersionMajor = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 6 and 7.
        ''' </summary>
        Private mVersionMinor As UInt16
        Public Property VersionMinor() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mVersionMinor)
            End Get
            Set(ByVal value As UInt16)
                mVersionMinor = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 8 and 9.
        ''' </summary>
        Private mVersionRevision As UInt16
        Public Property VersionRevision() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mVersionRevision)
            End Get
            Set(ByVal value As UInt16)
                mVersionRevision = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' VersionBios again covers offsets 10 to 17.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public VersionBios() As Byte
        ''' <summary>
        ''' VersionPic again covers offsets 18 to 23.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)> _
        Public VersionPic() As Byte
        ''' <summary>
        ''' Ends at offset 33, which is why the constructor needs 34 bytes before choosing
        ''' GetVersion2.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)> _
        Public VersionLateral() As Byte

        ''' <summary>
        ''' Keeps the first 24 bytes as GetVersion; VersionLateral is dropped.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As VendorResponse_GetVersion2) As VendorResponse_GetVersion
            ' Assigned from PtrToStructure before return.
            Dim ret As VendorResponse_GetVersion
            ' The boxed source marshals to 34 bytes.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' All 34 bytes, VersionLateral included, are written to the block.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Only the first 24 bytes are read back, so the version numbers and both shorter
            ' arrays survive unchanged.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(VendorResponse_GetVersion)), VendorResponse_GetVersion)
            ' The result holds its own arrays, so freeing the block leaves it intact.
            Marshal.FreeHGlobal(ptr)
            ' As a Widening operator, it lets a GetVersion2 value be assigned to a GetVersion
            ' variable without an explicit cast.
            Return ret
        End Operator

    End Structure

    ' REQ_GET_CARD_INFO用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetCardInfo
        Implements IVendorResponse
        ''' <summary>
        ''' 43 bytes: the header, CardType at 4, IDm (8) at 5, PMm (8) at 13, SystemCode at 21,
        ''' ControlCardType at 23, ControlCompanyCode at 25, ControlId (12) at 27 and Snr at 39.
        ''' Pack:=1 keeps the UInt16 and UInt32 fields at these odd offsets. Default alignment
        ''' would insert padding after CardType and shift every later field.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header precedes CardType, the first of several fields that leave later multi-byte
        ''' values at odd offsets.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' CardType is the single unconverted byte at offset 4. It pushes IDm and every later field
        ''' onto odd offsets.
        ''' </summary>
        Public CardType As Byte
        ''' <summary>
        ''' IDm occupies offsets 5 to 12 as raw bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public IDm() As Byte
        ''' <summary>
        ''' PMm occupies offsets 13 to 20 as raw bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public PMm() As Byte
        ''' <summary>
        ''' Offsets 21 and 22, converted through SecPort like the header.
        ''' </summary>
        Private mSystemCode As UInt16
        Public Property SystemCode() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mSystemCode)
            End Get
            Set(ByVal value As UInt16)
                mSystemCode = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 23 and 24.
        ''' </summary>
        Private mControlCardType As UInt16
        Public Property ControlCardType() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mControlCardType)
            End Get
            Set(ByVal value As UInt16)
                mControlCardType = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 25 and 26.
        ''' </summary>
        Private mControlCompanyCode As UInt16
        Public Property ControlCompanyCode() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mControlCompanyCode)
            End Get
            Set(ByVal value As UInt16)
                mControlCompanyCode = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' ControlId occupies offsets 27 to 38 as raw bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)> _
        Public ControlId() As Byte
        ''' <summary>
        ''' Snr is converted as one UInt32, so all four bytes are reversed together, not as two
        ''' 16-bit halves.
        ''' </summary>
        Private mSnr As UInt32
        ''' <summary>
        ''' The last field, at offsets 39 to 42, so the layout ends at 43 bytes.
        ''' </summary>
        Public Property Snr() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mSnr)
            End Get
            Set(ByVal value As UInt32)
                mSnr = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure
    ' REQ_GET_CARD_INFO2用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetCardInfo2
        Implements IVendorResponse
        ''' <summary>
        ''' 54 bytes: GetCardInfo's 43 bytes unchanged, plus FirmoIdLength at 43 and FirmoId
        ''' (10) at 44.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The first 43 bytes repeat GetCardInfo exactly, which the conversion at the end of this
        ''' structure depends on.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 4, as in GetCardInfo.
        ''' </summary>
        Public CardType As Byte
        ''' <summary>
        ''' Offsets 5 to 12.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public IDm() As Byte
        ''' <summary>
        ''' Offsets 13 to 20.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public PMm() As Byte
        ''' <summary>
        ''' Offsets 21 and 22.
        ''' </summary>
        Private mSystemCode As UInt16
        Public Property SystemCode() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mSystemCode)
            End Get
            Set(ByVal value As UInt16)
                mSystemCode = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 23 and 24.
        ''' </summary>
        Private mControlCardType As UInt16
        Public Property ControlCardType() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mControlCardType)
            End Get
            Set(ByVal value As UInt16)
                mControlCardType = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 25 and 26.
        ''' </summary>
        Private mControlCompanyCode As UInt16
        Public Property ControlCompanyCode() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mControlCompanyCode)
            End Get
            Set(ByVal value As UInt16)
                mControlCompanyCode = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 27 to 38.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)> _
        Public ControlId() As Byte
        ''' <summary>
        ''' Offsets 39 to 42, the end of the part shared with GetCardInfo.
        ''' </summary>
        Private mSnr As UInt32
        Public Property Snr() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mSnr)
            End Get
            Set(ByVal value As UInt32)
                mSnr = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' FirmoId always marshals as 10 bytes. FirmoIdLength is a separate byte carried as
        ''' received and is not applied to the array here.
        ''' </summary>
        Public FirmoIdLength As Byte
        ''' <summary>
        ''' FirmoId covers offsets 44 to 53, the last bytes of the layout.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)> _
        Public FirmoId() As Byte
        ''' <summary>
        ''' Keeps the first 43 bytes as GetCardInfo; FirmoIdLength and FirmoId are dropped.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As VendorResponse_GetCardInfo2) As VendorResponse_GetCardInfo
            ' Assigned from PtrToStructure before return.
            Dim ret As VendorResponse_GetCardInfo
            ' The boxed source marshals to 54 bytes.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' Writes the full 54-byte image, FirmoIdLength and FirmoId included.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Reads back only the first 43 bytes, ending with Snr at offsets 39 to 42.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(VendorResponse_GetCardInfo)), VendorResponse_GetCardInfo)
            ' The result's arrays were created by PtrToStructure, so freeing the block does not
            ' affect them.
            Marshal.FreeHGlobal(ptr)
            ' Widening, so a GetCardInfo2 value assigns implicitly to a GetCardInfo variable.
            Return ret
        End Operator
    End Structure

    ' REQ_GET_STATUS用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_Status
        Implements IVendorResponse
        ''' <summary>
        ''' 6 bytes: the header, then SwitchStatus at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by a single UInt16, making 6 bytes in all.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 and 5. It is converted like the header, so callers read it in the same order
        ''' as Command.
        ''' </summary>
        Private mSwitchStatus As UInt16
        Public Property SwitchStatus() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mSwitchStatus)
            End Get
            Set(ByVal value As UInt16)
                mSwitchStatus = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_CLEAR_REGIST用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_ClearRegist
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes; the constructor's test for it always passes once the header fits.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_SET_FELICA_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_SetFelicaCustomId
        Implements IVendorResponse
        ''' <summary>
        ''' 5 bytes: the header, then Number at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by one byte, 5 in all.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' A single byte at offset 4, so no conversion is needed.
        ''' </summary>
        Public Number As Byte
    End Structure

    ' REQ_GET_FELICA_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetFelicaCustomId
        Implements IVendorResponse
        ''' <summary>
        ''' 10 bytes: Number at 4, ServiceCode at 5 (an odd offset kept by Pack:=1), then Block,
        ''' Offset and Count at 7, 8 and 9.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by five fields totalling 6 bytes.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 4, one byte, unconverted.
        ''' </summary>
        Public Number As Byte
        ''' <summary>
        ''' Offsets 5 and 6, the only converted field after the header.
        ''' </summary>
        Private mServiceCode As UInt16
        Public Property ServiceCode() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mServiceCode)
            End Get
            Set(ByVal value As UInt16)
                mServiceCode = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 7.
        ''' </summary>
        Public Block As Byte
        ''' <summary>
        ''' Offset 8. The field named Offset is a reply value, not a position in this structure.
        ''' </summary>
        Public Offset As Byte
        ''' <summary>
        ''' Offset 9, the last byte of the 10-byte layout.
        ''' </summary>
        Public Count As Byte
    End Structure

    ' REQ_CLEAR_FELICA_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_ClearFelicaCustomId
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_SET_USER_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_SetUserId
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes. The constructor selects it whenever the header fits.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_GET_USER_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetUserId
        Implements IVendorResponse
        ''' <summary>
        ''' 21 bytes: the header, Last at 4, and Id (16) at 5.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header precedes Last and the 16-byte Id.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' A single unconverted byte at offset 4.
        ''' </summary>
        Public Last As Byte
        ''' <summary>
        ''' Id covers offsets 5 to 20 as raw bytes. Its marshalled length stays 16 whatever the
        ''' reply says about its size.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public Id() As Byte
    End Structure
    ' REQ_GET_USER_ID2用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetUserId2
        Implements IVendorResponse
        ''' <summary>
        ''' 37 bytes: GetUserId's 21 bytes unchanged, plus IdSize at 21, IdMode at 22 and
        ''' Reserved (14) at 23.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The first 21 bytes repeat GetUserId exactly, which the conversion below relies on.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 4.
        ''' </summary>
        Public Last As Byte
        ''' <summary>
        ''' Offsets 5 to 20.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public Id() As Byte
        ''' <summary>
        ''' IdSize is carried as received; Id always marshals as 16 bytes regardless of it.
        ''' </summary>
        Public IdSize As Byte
        ''' <summary>
        ''' Offset 22, a single unconverted byte.
        ''' </summary>
        Public IdMode As Byte
        ''' <summary>
        ''' Reserved counts toward the 37-byte size. Changing its length changes the length test
        ''' that selects this layout over GetUserId.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=14)> _
        Public Reserved() As Byte

        ''' <summary>
        ''' Keeps the first 21 bytes as GetUserId; IdSize, IdMode and Reserved are dropped.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As VendorResponse_GetUserId2) As VendorResponse_GetUserId
            ' Assigned from PtrToStructure before return.
            Dim ret As VendorResponse_GetUserId
            ' The boxed source marshals to 37 bytes.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' Writes the full 37-byte image, Reserved included.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Reads back only offsets 0 to 20, so Last and Id carry over and everything after
            ' offset 20 is dropped.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(VendorResponse_GetUserId)), VendorResponse_GetUserId)
            ' The result owns its Id array, so the block can be freed.
            Marshal.FreeHGlobal(ptr)
            ' Widening, so a GetUserId2 value assigns implicitly to a GetUserId variable.
            Return ret
        End Operator
    End Structure

    ' REQ_CLEAR_USER_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_ClearUserId
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_GET_VENDOR_LOG用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetVendorLog
        Implements IVendorResponse
        ''' <summary>
        ''' 32 bytes: the header, DateCount (UInt32) at 4, EventNumber at 8, CardType at 10,
        ''' KeyStatus at 11, Id (16) at 12, OpenChargeTime at 28 and CloseChargeTime at 30.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header precedes the log fields, which start with the 4-byte DateCount at offset 4.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 to 7. This UInt32 field is passed to SecPort as a single 4-byte value.
        ''' </summary>
        Private mDateCount As UInt32
        Public Property DateCount() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mDateCount)
            End Get
            Set(ByVal value As UInt32)
                mDateCount = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 8 and 9.
        ''' </summary>
        Private mEventNumber As UInt16
        Public Property EventNumber() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mEventNumber)
            End Get
            Set(ByVal value As UInt16)
                mEventNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 10, a single unconverted byte.
        ''' </summary>
        Public CardType As Byte
        ''' <summary>
        ''' Offset 11, a single unconverted byte.
        ''' </summary>
        Public KeyStatus As Byte
        ''' <summary>
        ''' Id covers offsets 12 to 27 as raw bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public Id() As Byte
        ''' <summary>
        ''' Offsets 28 and 29.
        ''' </summary>
        Private mOpenChargeTime As UInt16
        Public Property OpenChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mOpenChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mOpenChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 30 and 31, the end of the 32-byte layout.
        ''' </summary>
        Private mCloseChargeTime As UInt16
        Public Property CloseChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCloseChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mCloseChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_GET_VENDOR_LOG2用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetVendorLog2
        Implements IVendorResponse
        ''' <summary>
        ''' 36 bytes: GetVendorLog's 32 bytes unchanged, plus OpenChargeVoltage at 32 and
        ''' CloseChargeVoltage at 34.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The first 32 bytes repeat GetVendorLog exactly.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 to 7, as in GetVendorLog.
        ''' </summary>
        Private mDateCount As UInt32
        Public Property DateCount() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mDateCount)
            End Get
            Set(ByVal value As UInt32)
                mDateCount = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 8 and 9.
        ''' </summary>
        Private mEventNumber As UInt16
        Public Property EventNumber() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mEventNumber)
            End Get
            Set(ByVal value As UInt16)
                mEventNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 10.
        ''' </summary>
        Public CardType As Byte
        ''' <summary>
        ''' Offset 11.
        ''' </summary>
        Public KeyStatus As Byte
        ''' <summary>
        ''' Offsets 12 to 27.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public Id() As Byte
        ''' <summary>
        ''' Offsets 28 and 29.
        ''' </summary>
        Private mOpenChargeTime As UInt16
        Public Property OpenChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mOpenChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mOpenChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 30 and 31, the last field shared with GetVendorLog.
        ''' </summary>
        Private mCloseChargeTime As UInt16
        Public Property CloseChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCloseChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mCloseChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 32 and 33.
        ''' </summary>
        Private mOpenChargeVoltage As UInt16
        Public Property OpenChargeVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mOpenChargeVoltage)
            End Get
            Set(ByVal value As UInt16)
                mOpenChargeVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 34 and 35, the end of the 36-byte layout.
        ''' </summary>
        Private mCloseChargeVoltage As UInt16
        Public Property CloseChargeVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCloseChargeVoltage)
            End Get
            Set(ByVal value As UInt16)
                mCloseChargeVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' Keeps the first 32 bytes as GetVendorLog; both voltage fields are dropped.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As VendorResponse_GetVendorLog2) As VendorResponse_GetVendorLog
            ' Assigned from PtrToStructure before return.
            Dim ret As VendorResponse_GetVendorLog
            ' The boxed source marshals to 36 bytes.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' Writes all 36 bytes, both voltage fields included.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Reads back offsets 0 to 31, so the log entry stays intact and the voltages are
            ' dropped.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(VendorResponse_GetVendorLog)), VendorResponse_GetVendorLog)
            ' The result owns its Id array, so the block can be freed.
            Marshal.FreeHGlobal(ptr)
            ' Widening, so a GetVendorLog2 value assigns implicitly to a GetVendorLog variable.
            Return ret
        End Operator
    End Structure

    ' REQ_GET_VENDOR_LOG3用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetVendorLog3
        Implements IVendorResponse
        ''' <summary>
        ''' 38 bytes: GetVendorLog2's 36 bytes unchanged, plus CardReadVoltage at 36.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The first 36 bytes repeat GetVendorLog2 exactly.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 to 7.
        ''' </summary>
        Private mDateCount As UInt32
        Public Property DateCount() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mDateCount)
            End Get
            Set(ByVal value As UInt32)
                mDateCount = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 8 and 9.
        ''' </summary>
        Private mEventNumber As UInt16
        Public Property EventNumber() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mEventNumber)
            End Get
            Set(ByVal value As UInt16)
                mEventNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 10.
        ''' </summary>
        Public CardType As Byte
        ''' <summary>
        ''' Offset 11.
        ''' </summary>
        Public KeyStatus As Byte
        ''' <summary>
        ''' Offsets 12 to 27.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public Id() As Byte
        ''' <summary>
        ''' Offsets 28 and 29.
        ''' </summary>
        Private mOpenChargeTime As UInt16
        Public Property OpenChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mOpenChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mOpenChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 30 and 31.
        ''' </summary>
        Private mCloseChargeTime As UInt16
        Public Property CloseChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCloseChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mCloseChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 32 and 33.
        ''' </summary>
        Private mOpenChargeVoltage As UInt16
        Public Property OpenChargeVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mOpenChargeVoltage)
            End Get
            Set(ByVal value As UInt16)
                mOpenChargeVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 34 and 35.
        ''' </summary>
        Private mCloseChargeVoltage As UInt16
        Public Property CloseChargeVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCloseChargeVoltage)
            End Get
            Set(ByVal value As UInt16)
                mCloseChargeVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 36 and 37, the end of the 38-byte layout.
        ''' </summary>
        Private mCardReadVoltage As UInt16
        Public Property CardReadVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCardReadVoltage)
            End Get
            Set(ByVal value As UInt16)
                mCardReadVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' Keeps the first 32 bytes as GetVendorLog, dropping all three voltage fields.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As VendorResponse_GetVendorLog3) As VendorResponse_GetVendorLog
            ' Assigned from PtrToStructure before return.
            Dim ret As VendorResponse_GetVendorLog
            ' The boxed source marshals to 38 bytes.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' Writes all 38 bytes to the block.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Reads back offsets 0 to 31 only. Because the target type fixes the read size, the
            ' same source block serves both conversions of this structure.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(VendorResponse_GetVendorLog)), VendorResponse_GetVendorLog)
            ' Frees the block once the separate copy exists.
            Marshal.FreeHGlobal(ptr)
            ' Widening, so a GetVendorLog3 value assigns implicitly to a GetVendorLog variable.
            Return ret
        End Operator

        ''' <summary>
        ''' Keeps the first 36 bytes as GetVendorLog2, dropping only CardReadVoltage. Both
        ''' conversions rely on each shorter log layout being an exact prefix of the next.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As VendorResponse_GetVendorLog3) As VendorResponse_GetVendorLog2
            ' Assigned from PtrToStructure before return.
            Dim ret As VendorResponse_GetVendorLog2
            ' The source size is again 38 bytes.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' Writes all 38 bytes, as in the other conversion.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Reads back offsets 0 to 35, keeping both charge voltages.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(VendorResponse_GetVendorLog2)), VendorResponse_GetVendorLog2)
            ' The result owns its arrays, so freeing is safe to do here.
            Marshal.FreeHGlobal(ptr)
            ' The two operators differ only in their target types, so VB selects one by the type
            ' being assigned to.
            Return ret
        End Operator


    End Structure


    ' REQ_CLEAR_VENDOR_LOG用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_ClearVendorLog
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_SET_MIFARE_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_SetMifareCustomId
        Implements IVendorResponse
        ''' <summary>
        ''' 5 bytes: the header, then Number at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by one byte, 5 in all.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' A single unconverted byte at offset 4.
        ''' </summary>
        Public Number As Byte
    End Structure

    ' REQ_GET_MIFARE_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetMifareCustomId
        Implements IVendorResponse
        ''' <summary>
        ''' 15 bytes: Number, Block, Offset, Count and AuthMode as single bytes at offsets 4 to
        ''' 8, then AuthKey (6) at 9.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by five single-byte fields and the 6-byte AuthKey.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 4.
        ''' </summary>
        Public Number As Byte
        ''' <summary>
        ''' Offset 5.
        ''' </summary>
        Public Block As Byte
        ''' <summary>
        ''' Offset 6. The name is a reply field, not a position in this structure.
        ''' </summary>
        Public Offset As Byte
        ''' <summary>
        ''' Offset 7.
        ''' </summary>
        Public Count As Byte
        ''' <summary>
        ''' Offset 8, the last single-byte field.
        ''' </summary>
        Public AuthMode As Byte
        ''' <summary>
        ''' AuthKey covers offsets 9 to 14 as raw bytes and is copied without conversion.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)> _
        Public AuthKey() As Byte
    End Structure

    ' REQ_CLEAR_MIFARE_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_ClearMifareCustomId
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_UPDATE_FIRMWARE用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_UpdateFirmware
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure


    ' REQ_SET_PARAM用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_SetParam
        Implements IVendorResponse
        ''' <summary>
        ''' 6 bytes: the header, then Number as a UInt16 at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by one UInt16, 6 bytes in all.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 and 5, converted through SecPort like the header.
        ''' </summary>
        Private mNumber As UInt16
        Public Property Number() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mNumber)
            End Get
            Set(ByVal value As UInt16)
                mNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_GET_PARAM用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetParam
        Implements IVendorResponse
        ''' <summary>
        ''' 10 bytes: Number at 4, then ParamData as a UInt32 at 6, converted as one 32-bit
        ''' value.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by Number and the 4-byte ParamData, 10 bytes in all.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 and 5.
        ''' </summary>
        Private mNumber As UInt16
        Public Property Number() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mNumber)
            End Get
            Set(ByVal value As UInt16)
                mNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 6 to 9, passed to SecPort as a single 4-byte value.
        ''' </summary>
        Private mParamData As UInt32
        Public Property ParamData() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mParamData)
            End Get
            Set(ByVal value As UInt32)
                mParamData = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_SET_DATE_AND_TIME用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_SetDateAndTime
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_GET_DATE_AND_TIME用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_GetDateAndTime
        Implements IVendorResponse
        ''' <summary>
        ''' 8 bytes: the header, then DateTimeCount as a UInt32 at offset 4, converted as one
        ''' 32-bit value.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by the 4-byte DateTimeCount.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 to 7, the end of the 8-byte layout.
        ''' </summary>
        Private mDateTimeCount As UInt32
        Public Property DateTimeCount() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mDateTimeCount)
            End Get
            Set(ByVal value As UInt32)
                mDateTimeCount = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Header only, 4 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_CryptMode
        Implements IVendorResponse
        ''' <summary>
        ''' The same 4-byte header as the other header-only vendor layouts, with no extra field.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Header only, 4 bytes; the constructor selects it for vendor code 25.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_TestLed
        Implements IVendorResponse
        ''' <summary>
        ''' Header accessors as in every vendor layout.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_TEST_BUZZER用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_TestBuzzer
        Implements IVendorResponse
        ''' <summary>
        ''' Header only, 4 bytes; the constructor selects it for vendor code 26.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Header accessors as in every vendor layout.
        ''' </summary>
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' 34 bytes: the header, then LateralCommand as 30 bytes at offset 4; the constructor
    ''' selects it for vendor code 27.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorResponse_LateralCommand
        Implements IVendorResponse
        ''' <summary>
        ''' The header precedes the 30-byte LateralCommand array.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IVendorResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IVendorResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' LateralCommand covers offsets 4 to 33 as raw bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=30)> _
        Public LateralCommand() As Byte
    End Structure
#End Region

#Region "UserCommand"
    ' Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse
        Implements IUserResponse
        ''' <summary>
        ''' Header-only view for user replies, with the same 4-byte layout as VendorResponse. It
        ''' is the fallback when the code is unknown or the reply is too short.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' Read by the constructor through tmp.Command to choose the user case, so the converted
        ''' value decides the match.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_SET_DATE_AND_TIME用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_SetDateAndTime
        Implements IUserResponse
        ''' <summary>
        ''' Header only, 4 bytes; the constructor's test for it always passes once the header fits.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

    End Structure

    ' REQ_GET_DATE_AND_TIME用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetDateAndTime
        Implements IUserResponse
        ''' <summary>
        ''' 8 bytes: the header, then DateTimeCount as a UInt32 at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by the 4-byte DateTimeCount.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 to 7, passed to SecPort as one 4-byte value.
        ''' </summary>
        Private mDateTimeCount As UInt32
        Public Property DateTimeCount() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mDateTimeCount)
            End Get
            Set(ByVal value As UInt32)
                mDateTimeCount = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_GET_USER_LOG 自動生成コマンド用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetUserLog
        Implements IUserResponse
        ''' <summary>
        ''' 32 bytes, at the same offsets as VendorResponse_GetVendorLog, with LogDate in the
        ''' DateCount position and KeyState in the KeyStatus position.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header precedes the log fields, which start with LogDate at offset 4.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 to 7.
        ''' </summary>
        Private mLogDate As UInt32
        Public Property LogDate() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mLogDate)
            End Get
            Set(ByVal value As UInt32)
                mLogDate = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 8 and 9.
        ''' </summary>
        Private mEventNumber As UInt16
        Public Property EventNumber() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mEventNumber)
            End Get
            Set(ByVal value As UInt16)
                mEventNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 10.
        ''' </summary>
        Public CardType As Byte
        ''' <summary>
        ''' Offset 11, a single unconverted byte.
        ''' </summary>
        Public KeyState As Byte
        ''' <summary>
        ''' Id covers offsets 12 to 27 as raw bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public Id() As Byte
        ''' <summary>
        ''' Offsets 28 and 29.
        ''' </summary>
        Private mOpenChargeTime As UInt16
        Public Property OpenChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mOpenChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mOpenChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 30 and 31, the end of the 32-byte layout.
        ''' </summary>
        Private mCloseChargeTime As UInt16
        Public Property CloseChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCloseChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mCloseChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure


    ' REQ_GET_USER_LOG2 自動生成コマンド用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetUserLog2
        Implements IUserResponse
        ''' <summary>
        ''' 36 bytes: GetUserLog's 32 bytes unchanged, plus OpenChargeVoltage at 32 and
        ''' CloseChargeVoltage at 34.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The first 32 bytes repeat GetUserLog exactly.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 to 7, as in GetUserLog.
        ''' </summary>
        Private mLogDate As UInt32
        Public Property LogDate() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mLogDate)
            End Get
            Set(ByVal value As UInt32)
                mLogDate = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 8 and 9.
        ''' </summary>
        Private mEventNumber As UInt16
        Public Property EventNumber() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mEventNumber)
            End Get
            Set(ByVal value As UInt16)
                mEventNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 10.
        ''' </summary>
        Public CardType As Byte
        ''' <summary>
        ''' Offset 11.
        ''' </summary>
        Public KeyState As Byte
        ''' <summary>
        ''' Offsets 12 to 27.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public Id() As Byte
        ''' <summary>
        ''' Offsets 28 and 29.
        ''' </summary>
        Private mOpenChargeTime As UInt16
        Public Property OpenChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mOpenChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mOpenChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 30 and 31.
        ''' </summary>
        Private mCloseChargeTime As UInt16
        Public Property CloseChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCloseChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mCloseChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 32 and 33.
        ''' </summary>
        Private mOpenChargeVoltage As UInt16
        Public Property OpenChargeVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mOpenChargeVoltage)
            End Get
            Set(ByVal value As UInt16)
                mOpenChargeVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 34 and 35, the end of the 36-byte layout.
        ''' </summary>
        Private mCloseChargeVoltage As UInt16
        Public Property CloseChargeVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCloseChargeVoltage)
            End Get
            Set(ByVal value As UInt16)
                mCloseChargeVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' Keeps the first 32 bytes as GetUserLog; both voltage fields are dropped.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As UserResponse_GetUserLog2) As UserResponse_GetUserLog
            ' Assigned from PtrToStructure before return.
            Dim ret As UserResponse_GetUserLog
            ' The boxed source marshals to 36 bytes.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' Writes all 36 bytes to the block.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Reads back offsets 0 to 31 only.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(UserResponse_GetUserLog)), UserResponse_GetUserLog)
            ' The result owns its Id array, so the block can be freed.
            Marshal.FreeHGlobal(ptr)
            ' Widening, so a GetUserLog2 value assigns implicitly to a GetUserLog variable.
            Return ret
        End Operator
    End Structure

    ' REQ_GET_USER_LOG3 自動生成コマンド用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetUserLog3
        Implements IUserResponse
        ''' <summary>
        ''' 38 bytes: GetUserLog2's 36 bytes unchanged, plus CardReadVoltage at 36.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The first 36 bytes repeat GetUserLog2 exactly.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 to 7.
        ''' </summary>
        Private mLogDate As UInt32
        Public Property LogDate() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mLogDate)
            End Get
            Set(ByVal value As UInt32)
                mLogDate = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 8 and 9.
        ''' </summary>
        Private mEventNumber As UInt16
        Public Property EventNumber() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mEventNumber)
            End Get
            Set(ByVal value As UInt16)
                mEventNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 10.
        ''' </summary>
        Public CardType As Byte
        ''' <summary>
        ''' Offset 11.
        ''' </summary>
        Public KeyState As Byte
        ''' <summary>
        ''' Offsets 12 to 27.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public Id() As Byte
        ''' <summary>
        ''' Offsets 28 and 29.
        ''' </summary>
        Private mOpenChargeTime As UInt16
        Public Property OpenChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mOpenChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mOpenChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 30 and 31.
        ''' </summary>
        Private mCloseChargeTime As UInt16
        Public Property CloseChargeTime() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCloseChargeTime)
            End Get
            Set(ByVal value As UInt16)
                mCloseChargeTime = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 32 and 33.
        ''' </summary>
        Private mOpenChargeVoltage As UInt16
        Public Property OpenChargeVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mOpenChargeVoltage)
            End Get
            Set(ByVal value As UInt16)
                mOpenChargeVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 34 and 35.
        ''' </summary>
        Private mCloseChargeVoltage As UInt16
        Public Property CloseChargeVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCloseChargeVoltage)
            End Get
            Set(ByVal value As UInt16)
                mCloseChargeVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 36 and 37, the end of the 38-byte layout.
        ''' </summary>
        Private mCardReadVoltage As UInt16
        Public Property CardReadVoltage() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mCardReadVoltage)
            End Get
            Set(ByVal value As UInt16)
                mCardReadVoltage = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' Keeps the first 32 bytes as GetUserLog, dropping all three voltage fields.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As UserResponse_GetUserLog3) As UserResponse_GetUserLog
            ' Assigned from PtrToStructure before return.
            Dim ret As UserResponse_GetUserLog
            ' The boxed source marshals to 38 bytes.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' Writes all 38 bytes.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Reads back offsets 0 to 31, dropping everything from OpenChargeVoltage on.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(UserResponse_GetUserLog)), UserResponse_GetUserLog)
            ' Frees the block once the copy exists.
            Marshal.FreeHGlobal(ptr)
            ' Widening, so a GetUserLog3 value assigns implicitly to a GetUserLog variable.
            Return ret
        End Operator

        ''' <summary>
        ''' Keeps the first 36 bytes as GetUserLog2, dropping only CardReadVoltage. Each shorter
        ''' log layout must stay an exact prefix of the next for these conversions to hold.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As UserResponse_GetUserLog3) As UserResponse_GetUserLog2
            ' Assigned from PtrToStructure before return.
            Dim ret As UserResponse_GetUserLog2
            ' The source size is again 38 bytes.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' Writes all 38 bytes, as in the other conversion.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Reads back offsets 0 to 35, keeping both charge voltages.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(UserResponse_GetUserLog2)), UserResponse_GetUserLog2)
            ' The result owns its arrays, so the block can be freed here.
            Marshal.FreeHGlobal(ptr)
            ' VB picks between the two operators by the type of the variable being assigned to.
            Return ret
        End Operator
    End Structure

    ' REQ_CLEAR_USER_LOG Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_ClearUserLog
        Implements IUserResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_SET_FELICA_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_SetFelicaCustomId
        Implements IUserResponse
        ''' <summary>
        ''' 5 bytes: the header, then Number at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by one byte, 5 in all.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' A single unconverted byte at offset 4.
        ''' </summary>
        Public Number As Byte
    End Structure

    ' REQ_GET_FELICA_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetFelicaCustomId
        Implements IUserResponse
        ''' <summary>
        ''' 10 bytes: Number at 4, Service at 5 (an odd offset kept by Pack:=1), then Block,
        ''' Offset and Count at 7, 8 and 9.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by five fields totalling 6 bytes.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 4.
        ''' </summary>
        Public Number As Byte
        ''' <summary>
        ''' Offsets 5 and 6. This is the only converted field after the header.
        ''' </summary>
        Private mService As UInt16
        Public Property Service() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mService)
            End Get
            Set(ByVal value As UInt16)
                mService = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 7.
        ''' </summary>
        Public Block As Byte
        ''' <summary>
        ''' Offset 8. The name is a reply field, not a position here.
        ''' </summary>
        Public Offset As Byte
        ''' <summary>
        ''' Offset 9, the last byte of the 10-byte layout.
        ''' </summary>
        Public Count As Byte
    End Structure

    ' REQ_CLEAR_FELICA_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_ClearFelicaCustomId
        Implements IUserResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_CLEAR_PARAM Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_ClearParam
        Implements IUserResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_SET_USER_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_SetUserId
        Implements IUserResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_GET_USER_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetUserId
        Implements IUserResponse
        ''' <summary>
        ''' 21 bytes: the header, Last at 4, and Id (16) at 5.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header precedes Last and the 16-byte Id.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' A single unconverted byte at offset 4.
        ''' </summary>
        Public Last As Byte
        ''' <summary>
        ''' Id covers offsets 5 to 20 as raw bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public Id() As Byte
    End Structure

    ' REQ_GET_USER_ID2用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetUserId2
        Implements IUserResponse
        ''' <summary>
        ''' 37 bytes: GetUserId's 21 bytes unchanged, plus IdSize at 21, IdMode at 22 and
        ''' Reserved (14) at 23. Reserved counts toward the size used by the length test.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The first 21 bytes repeat GetUserId exactly.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 4.
        ''' </summary>
        Public Last As Byte
        ''' <summary>
        ''' Offsets 5 to 20.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public Id() As Byte
        ''' <summary>
        ''' Offset 21, copied as received and not applied to Id's length.
        ''' </summary>
        Public IdSize As Byte
        ''' <summary>
        ''' Offset 22.
        ''' </summary>
        Public IdMode As Byte
        ''' <summary>
        ''' Reserved covers offsets 23 to 36, the end of the 37-byte layout.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=14)> _
        Public Reserved() As Byte

        ''' <summary>
        ''' Keeps the first 21 bytes as GetUserId; IdSize, IdMode and Reserved are dropped.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As UserResponse_GetUserId2) As UserResponse_GetUserId
            ' Assigned from PtrToStructure before return.
            Dim ret As UserResponse_GetUserId
            ' The boxed source marshals to 37 bytes.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' Writes the full 37-byte image.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Reads back offsets 0 to 20, keeping Last and Id.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(UserResponse_GetUserId)), UserResponse_GetUserId)
            ' The result owns its Id array, so the block can be freed.
            Marshal.FreeHGlobal(ptr)
            ' Widening, so a GetUserId2 value assigns implicitly to a GetUserId variable.
            Return ret
        End Operator
    End Structure

    ' REQ_CLEAR_USER_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_ClearUserId
        Implements IUserResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_CLEAR_USER_ID_ALL用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_ClearUserIdAll
        Implements IUserResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_GET_SERIAL_NUMBER用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetSerialNumber
        Implements IUserResponse
        ''' <summary>
        ''' 20 bytes: the header, then SerialNumber as 16 bytes at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header precedes the 16-byte SerialNumber at offset 4.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' SerialNumber covers offsets 4 to 19 as raw bytes. Any decoding is left to the caller.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
        Public SerialNumber() As Byte
    End Structure

    ' REQ_GET_CARD_INFO用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetCardInfo
        Implements IUserResponse
        ''' <summary>
        ''' 43 bytes, at the same offsets as VendorResponse_GetCardInfo: CardType at 4, IDm at
        ''' 5, PMm at 13, SystemCode at 21, ControlCardType at 23, ControlCompanyCode at 25,
        ''' ControlId at 27 and Snr at 39.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header precedes CardType, after which multi-byte fields fall on odd offsets.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 4, a single unconverted byte.
        ''' </summary>
        Public CardType As Byte
        ''' <summary>
        ''' IDm covers offsets 5 to 12.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public IDm() As Byte
        ''' <summary>
        ''' PMm covers offsets 13 to 20.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public PMm() As Byte
        ''' <summary>
        ''' Offsets 21 and 22.
        ''' </summary>
        Private mSystemCode As UInt16
        Public Property SystemCode() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mSystemCode)
            End Get
            Set(ByVal value As UInt16)
                mSystemCode = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 23 and 24.
        ''' </summary>
        Private mControlCardType As UInt16
        Public Property ControlCardType() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mControlCardType)
            End Get
            Set(ByVal value As UInt16)
                mControlCardType = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 25 and 26.
        ''' </summary>
        Private mControlCompanyCode As UInt16
        Public Property ControlCompanyCode() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mControlCompanyCode)
            End Get
            Set(ByVal value As UInt16)
                mControlCompanyCode = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' ControlId covers offsets 27 to 38.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)> _
        Public ControlId() As Byte
        ''' <summary>
        ''' Offsets 39 to 42, passed to SecPort as one 4-byte value.
        ''' </summary>
        Private mSnr As UInt32
        Public Property Snr() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mSnr)
            End Get
            Set(ByVal value As UInt32)
                mSnr = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_GET_CARD_INFO2用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetCardInfo2
        Implements IUserResponse
        ''' <summary>
        ''' 54 bytes: GetCardInfo's 43 bytes unchanged, plus FirmoIdLength at 43 and FirmoId
        ''' (10) at 44.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The first 43 bytes repeat GetCardInfo exactly.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 4.
        ''' </summary>
        Public CardType As Byte
        ''' <summary>
        ''' Offsets 5 to 12.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public IDm() As Byte
        ''' <summary>
        ''' Offsets 13 to 20.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Public PMm() As Byte
        ''' <summary>
        ''' Offsets 21 and 22.
        ''' </summary>
        Private mSystemCode As UInt16
        Public Property SystemCode() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mSystemCode)
            End Get
            Set(ByVal value As UInt16)
                mSystemCode = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 23 and 24.
        ''' </summary>
        Private mControlCardType As UInt16
        Public Property ControlCardType() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mControlCardType)
            End Get
            Set(ByVal value As UInt16)
                mControlCardType = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 25 and 26.
        ''' </summary>
        Private mControlCompanyCode As UInt16
        Public Property ControlCompanyCode() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mControlCompanyCode)
            End Get
            Set(ByVal value As UInt16)
                mControlCompanyCode = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 27 to 38.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)> _
        Public ControlId() As Byte
        ''' <summary>
        ''' Offsets 39 to 42, the end of the part shared with GetCardInfo.
        ''' </summary>
        Private mSnr As UInt32
        Public Property Snr() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mSnr)
            End Get
            Set(ByVal value As UInt32)
                mSnr = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' Offset 43, a single byte copied as received. It does not change how many FirmoId bytes
        ''' are marshalled.
        ''' </summary>
        Public FirmoIdLength As Byte
        ''' <summary>
        ''' FirmoId covers offsets 44 to 53 and always marshals as 10 bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)> _
        Public FirmoId() As Byte

        ''' <summary>
        ''' Keeps the first 43 bytes as GetCardInfo; FirmoIdLength and FirmoId are dropped.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal obj As UserResponse_GetCardInfo2) As UserResponse_GetCardInfo
            ' Assigned from PtrToStructure before return.
            Dim ret As UserResponse_GetCardInfo
            ' The boxed source marshals to 54 bytes.
            Dim size As Integer = Marshal.SizeOf(obj)
            Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
            ' Writes the full 54-byte image.
            Marshal.StructureToPtr(obj, ptr, False)
            ' Reads back offsets 0 to 42 only.
            ret = CType(Marshal.PtrToStructure(ptr, GetType(UserResponse_GetCardInfo)), UserResponse_GetCardInfo)
            ' The result owns its arrays, so the block can be freed.
            Marshal.FreeHGlobal(ptr)
            ' Widening, so a GetCardInfo2 value assigns implicitly to a GetCardInfo variable.
            Return ret
        End Operator
    End Structure

    ' REQ_CLEAR_REGIST用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_ClearRegist
        Implements IUserResponse
        ''' <summary>
        ''' Header only, 4 bytes.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_SET_MIFARE_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_SetMifareCustomId
        Implements IUserResponse
        ''' <summary>
        ''' 5 bytes: the header, then Number at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by one byte, 5 in all.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' A single unconverted byte at offset 4.
        ''' </summary>
        Public Number As Byte
    End Structure

    ' REQ_GET_MIFARE_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetMifareCustomId
        Implements IUserResponse
        ''' <summary>
        ''' 15 bytes: five single-byte fields at offsets 4 to 8, then AuthKey (6) at 9.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header precedes five single-byte fields and the 6-byte AuthKey.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offset 4.
        ''' </summary>
        Public Number As Byte
        ''' <summary>
        ''' Offset 5.
        ''' </summary>
        Public Block As Byte
        ''' <summary>
        ''' Offset 6. The name is a reply field, not a position here.
        ''' </summary>
        Public Offset As Byte
        ''' <summary>
        ''' Offset 7.
        ''' </summary>
        Public Count As Byte
        ''' <summary>
        ''' Offset 8.
        ''' </summary>
        Public AuthMode As Byte
        ''' <summary>
        ''' AuthKey covers offsets 9 to 14 as raw bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)> _
        Public AuthKey() As Byte
    End Structure

    ' REQ_CLEAR_MIFARE_CUSTOM_ID用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_ClearMifareCustomId
        Implements IUserResponse
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_SET_PARAM用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_SetParam
        Implements IUserResponse
        ''' <summary>
        ''' 6 bytes: the header, then Number as a UInt16 at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by one UInt16, 6 bytes in all.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property

        ''' <summary>
        ''' Offsets 4 and 5, converted through SecPort like the header.
        ''' </summary>
        Private mNumber As UInt16
        Public Property Number() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mNumber)
            End Get
            Set(ByVal value As UInt16)
                mNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ' REQ_GET_PARAM用Response構造体
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_GetParam
        Implements IUserResponse
        ''' <summary>
        ''' 10 bytes: Number at 4, then ParamData as a UInt32 at 6.
        ''' </summary>
        Private mCommand As UInt16
        ''' <summary>
        ''' The header is followed by Number and the 4-byte ParamData.
        ''' </summary>
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 and 5.
        ''' </summary>
        Private mNumber As UInt16
        Public Property Number() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mNumber)
            End Get
            Set(ByVal value As UInt16)
                mNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 6 to 9, passed to SecPort as one 4-byte value.
        ''' </summary>
        Private mParamData As UInt32
        Public Property ParamData() As UInt32
            Get
                Return SecPort.NetworkToHostOrder(mParamData)
            End Get
            Set(ByVal value As UInt32)
                mParamData = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure


    ''' <summary>
    ''' 6 bytes: the header, then Status at offset 4; the constructor selects it for user code
    ''' 0.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserResponse_Status
        Implements IUserResponse
        ''' <summary>
        ''' Header accessors as in every user layout. Status follows at offset 4.
        ''' </summary>
        Private mCommand As UInt16
        Public Property Command() As UInt16 Implements IUserResponse.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UInt16)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Private mError As UInt16
        Public Property [Error]() As UInt16 Implements IUserResponse.Error
            Get
                Return SecPort.NetworkToHostOrder(mError)
            End Get
            Set(ByVal value As UInt16)
                mError = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        ''' <summary>
        ''' Offsets 4 and 5, the end of the 6-byte layout.
        ''' </summary>
        Private mStatus As UInt16
        ''' <summary>
        ''' The brackets make Status usable as a property name here, and it is converted like every
        ''' other UInt16 field.
        ''' </summary>
        Public Property [Status]() As UInt16
            Get
                Return SecPort.NetworkToHostOrder(mStatus)
            End Get
            Set(ByVal value As UInt16)
                mStatus = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

#End Region

#End Region

End Class
