Partial Public Class SecCommandBuilder

    ''' <summary>
    ''' Builds command packets for the lock protocol. Each Create factory fills one layout
    ''' structure, sets its code through the Command property so it is stored in network order, and
    ''' wraps it with its CommandType in a new SecCommandBuilder. GetBytes then marshals the
    ''' structure into the exact packet bytes, relying on Pack:=1 and fixed ByValArray sizes. User,
    ''' vendor and certificate codes overlap, so the CommandType carried with each builder tells
    ''' them apart. An instance also stores session key, IV, timeout and retry values, which are
    ''' read and written only through their properties here.
    ''' </summary>
    Private mCommand As SecCommandBuilder.ICommand
    ''' <summary>
    ''' This is set by the constructor or the CommandType property and is never derived from the
    ''' structure, so a builder can pair any structure with any type.
    ''' </summary>
    Private mCommandType As CommandType
    ''' <summary>
    ''' These are defaults only; the properties below store any value without a range check.
    ''' </summary>
    Private mTimeout As Integer = 500
    ''' <summary>
    ''' Like mTimeout, this is only stored and returned through its property; nothing in this class
    ''' uses it when building packets.
    ''' </summary>
    Private mRetryInterval As Integer = 2000
    ''' <summary>
    ''' An upper bound of 7 gives 8 bytes. The SessionKey and SessionIv setters size their checks
    ''' and copies from these arrays.
    ''' </summary>
    Private mSessionKey(7) As Byte
    ''' <summary>
    ''' Its length of 8 is both the minimum that the SessionIv setter accepts and the number of
    ''' bytes it copies.
    ''' </summary>
    Private mSessionIv(7) As Byte

    ''' <summary>
    ''' These values are written into bytes 0-1 of certificate packets. The vendor certificate codes
    ''' start at &amp;H10, so they never collide with the user-side ones.
    ''' </summary>
    Public Enum CertificateCommand As UShort
        ''' <summary>
        ''' The user-side certificate codes run from 0 to 3; Pass1 goes out in the first two packet
        ''' bytes as 00 00 and Pass2 as 00 01.
        ''' </summary>
        Pass1 = &H0
        Pass2 = &H1
        SetCryptMode = &H2
        ''' <summary>
        ''' GetCryptMode (3) is built by CreateCertificationGetCryptMode, whose name differs from
        ''' the other certificate factories.
        ''' </summary>
        GetCryptMode = &H3

        ''' <summary>
        ''' VendorPass1 goes out as 00 10, so the vendor certificate steps differ from the user ones
        ''' even within the same CommandType.
        ''' </summary>
        VendorPass1 = &H10
        VendorPass2 = &H11
        VendorClearCryptMode = &H12
        ''' <summary>
        ''' VendorSetCryptMode (&amp;H13) uses the same 28-byte layout as SetCryptMode; only the
        ''' code in bytes 0-1 differs.
        ''' </summary>
        VendorSetCryptMode = &H13
        VendorGetCryptMode = &H14
    End Enum

    ''' <summary>
    ''' These numbers overlap VendorCommand; Status, for example, is 0 here and &amp;HC there. The
    ''' code alone does not say which set a packet belongs to, so each SecCommandBuilder also carries its
    ''' CommandType.
    ''' </summary>
    Public Enum UserCommand As UShort
        ''' <summary>
        ''' The user codes are sequential from 0 to &amp;H12; for example, GetDateAndTime goes out
        ''' as 00 02 and ClearUserIdAll as 00 0C.
        ''' </summary>
        Status = &H0
        SetDateAndTime = &H1
        GetDateAndTime = &H2
        ''' <summary>
        ''' A log read sends this code repeatedly: the first request sets First to 1 and later ones
        ''' set it to 0, with the same event mask each time.
        ''' </summary>
        GetUserLog = &H3
        ClearUserLog = &H4
        SetFelicaCustomId = &H5
        GetFelicaCustomId = &H6
        ClearFelicaCustomId = &H7
        ClearParam = &H8
        ''' <summary>
        ''' SetUserId (9) and ClearUserId (&amp;HB) share the 34-byte ID layout, while
        ''' ClearUserIdAll (&amp;HC) carries only the code.
        ''' </summary>
        SetUserId = &H9
        GetUserId = &HA
        ClearUserId = &HB
        ClearUserIdAll = &HC
        GetSerialNumber = &HD
        GetCardInfo = &HE
        ClearRegist = &HF
        SetMifareCustomId = &H10
        GetMifareCustomId = &H11
        ClearMifareCustomId = &H12
        ''' <summary>
        ''' The parameter commands use &amp;H1000 and &amp;H1001 in both the user and vendor sets,
        ''' apart from the sequential codes.
        ''' </summary>
        SetParam = &H1000
        ''' <summary>
        ''' GetParam goes out as 10 01 and SetParam as 10 00, each followed by the parameter number.
        ''' </summary>
        GetParam = &H1001
    End Enum

    ''' <summary>
    ''' Vendor codes are sent with CommandType.Vendor; they run from 0 to &amp;H1B without gaps,
    ''' followed by UpdateFirmware and the two parameter codes.
    ''' </summary>
    Public Enum VendorCommand As UShort
        ClearParamAll = &H0
        ClearCtrlParam = &H1
        ClearUserLog = &H2
        ClearUserIdAll = &H3
        SetSerialNumber = &H4
        GetSerialNumber = &H5
        SetDateAndTime = &H6
        GetDateAndTime = &H7
        OpenKey = &H8
        CloseKey = &H9
        GetVersion = &HA
        GetCardInfo = &HB
        Status = &HC
        ClearRegist = &HD
        ''' <summary>
        ''' The three FeliCa custom-ID codes here end in Param, and the vendor FeliCa factories use
        ''' these names for their code.
        ''' </summary>
        SetFelicaCustomIdParam = &HE
        GetFelicaCustomIdParam = &HF
        ClearFelicaCustomIdParam = &H10
        SetUserId = &H11
        GetUserId = &H12
        ClearUserId = &H13
        ''' <summary>
        ''' GetVendorLog (&amp;H14) has no user counterpart; its request uses the same eight-byte
        ''' layout as the user GetUserLog request.
        ''' </summary>
        GetVendorLog = &H14
        ClearVendorLog = &H15
        SetMifareCustomId = &H16
        GetMifareCustomId = &H17
        ClearMifareCustomId = &H18

        ''' <summary>
        ''' The two test codes and LateralCommand (&amp;H19 to &amp;H1B) follow directly after
        ''' ClearMifareCustomId (&amp;H18).
        ''' </summary>
        TestLed = &H19
        TestBuzzer = &H1A
        LateralCommand = &H1B
        ''' <summary>
        ''' &amp;HFFFF is the largest UShort value and sends as FF FF in either byte order.
        ''' </summary>
        UpdateFirmware = &HFFFF

        SetParam = &H1000
        GetParam = &H1001
    End Enum

    ''' <summary>
    ''' These are sent in the 2-byte Number field of the parameter commands. Values without a name
    ''' here (9 to 15, 19 to 21) can still be sent through CreateVendorGetCtrlParam, which takes a
    ''' plain UShort.
    ''' </summary>
    Public Enum ParameterNumber As UShort
        ''' <summary>
        ''' Numbers 0 to 8 describe the model and the firmware versions; VersionMajor goes out in
        ''' the Number field as 00 02.
        ''' </summary>
        ModelId = 0
        ModelSubId = 1
        VersionMajor = 2
        VersionMinor = 3
        VersionRevision = 4
        BiosVersion = 5
        BiosDate = 6
        PicVersion = 7
        PicDate = 8

        ''' <summary>
        ''' Card and ID settings start at 16; IdMode is 17, which the Number setter sends as 00 11.
        ''' </summary>
        CardMode = 16
        IdMode = 17
        SysCode = 18

        ''' <summary>
        ''' Numbers 22 to 25 are contiguous; KeyOpenTime is 23 and goes out as 00 17.
        ''' </summary>
        BuzzVolume = 22
        KeyOpenTime = 23
        DoorOpenAlarmTime = 24
        RecordLogType = 25

        BatteryAlarmValue = 26

        ''' <summary>
        ''' MainModule.ReadCtrlParam reads CtrlCompanyCode (27, sent as 00 1B) together with IdMode
        ''' and IdSize for its file headers.
        ''' </summary>
        CtrlCompanyCode = 27
        CtrlCardIdUpper = 28
        CtrlCardIdLower = 29

        ''' <summary>
        ''' The LED settings take 30 to 32; LedBlink goes out as 00 20.
        ''' </summary>
        LedBrightGreen = 30
        LedBrightRed = 31
        LedBlink = 32

        ''' <summary>
        ''' Numbers 33 to 37 are contiguous; SolenoidErrorVolt is 37 and goes out as 00 25.
        ''' </summary>
        DoorCloseWaitTime = 33
        SolenoidWarningTime = 34
        SolenoidWarningVolt = 35
        SolenoidErrorTime = 36
        SolenoidErrorVolt = 37

        BuzzerTone = 38

        CardReadErrorVolt = 39

        ''' <summary>
        ''' IdSize is the highest named number, 40, sent as 00 28.
        ''' </summary>
        IdSize = 40

    End Enum

    ''' <summary>
    ''' These are bit flags that may be combined; EncryptCommand Or EncryptCert gives 3. The result
    ''' is stored in a single byte of the SetCryptMode packets.
    ''' </summary>
    <Flags()> _
    Public Enum EncryptMode As Byte
        ''' <summary>
        ''' None sends a zero byte; the two flags below take bits 0 and 1.
        ''' </summary>
        None = 0
        EncryptCommand = &H1
        EncryptCert = &H2
    End Enum

    ''' <summary>
    ''' Each certificate structure implements this, so its code can be read back in host order
    ''' through the interface without knowing the structure type.
    ''' </summary>
    Public Interface ICertificateCommand
        Inherits ICommand
        Property Command() As UShort
    End Interface

    ''' <summary>
    ''' Every UserCommand_ structure implements this; the code property has the same shape in all
    ''' three families.
    ''' </summary>
    Public Interface IUserCommand
        Inherits ICommand
        Property Command() As UShort
    End Interface

    Public Interface IVendorCommand
        Inherits ICommand
        Property Command() As UShort
    End Interface

    ''' <summary>
    ''' Pack:=1 removes all alignment padding so the marshalled bytes match the packet byte for
    ''' byte. Every command structure below relies on this. Without it, a UShort or UInteger after a
    ''' single Byte would be shifted to an aligned offset and the packet would gain filler bytes.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure KeepAlive
        Implements ICommand
        ''' <summary>
        ''' Marshal.SizeOf gives 1 byte for this structure because of the single-element ByValArray.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=1)> _
        Private mData As Byte()
    End Structure

    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure ExitCommunication
        Implements ICommand
        ''' <summary>
        ''' This has the same one-byte layout as KeepAlive.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=1)> _
        Private mData As Byte()
    End Structure

    ''' <summary>
    ''' Each command structure stores mCommand already passed through HostToNetworkOrder, and the
    ''' Command getter converts it back. Callers therefore see host values while the marshalled
    ''' bytes are in network order. For example, setting &amp;H1001 sends bytes 10 01.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_GetVersion
        Implements IVendorCommand
        ''' <summary>
        ''' This must stay the first field, because the command code occupies bytes 0 and 1 of every
        ''' packet.
        ''' </summary>
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                ' NetworkToHostOrder undoes the swap made by the setter, so reading back after
                ' CreateVendorGetVersion gives &H0A while the packet holds 00 0A.
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Marshal.SizeOf gives 2, so CreateVendorGetCardInfo produces the two-byte packet 00 0B.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_GetCardInfo
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' CreateVendorClearParamAll produces the two bytes 00 00, the same bytes as a user Status
    ''' request, so only the CommandType separates the two.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_ClearParamAll
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorClearCtrlParam is 00 01.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_ClearCtrlParam
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorClearMifareCustomId is 00 18.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_ClearMifareCustomId
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorClearRegist is 00 0D.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_ClearRegist
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The vendor clear-all packet is 00 03, while the user ClearUserIdAll sends 00 0C.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_ClearUserIdAll
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorClearUserLog is 00 02.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_ClearUserLog
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorClearVendorLog is 00 15.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_ClearVendorLog
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorCloseKey is 00 09; OpenKey has the same layout and
    ''' sends 00 08.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_CloseKey
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 4 bytes: Command 0-1, Number 2-3.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_GetCtrlParam
        Implements IVendorCommand
        Private mCommand As UShort
        ''' <summary>
        ''' Number is swapped like Command, so CreateVendorGetCtrlParam(27) gives the packet 10 01
        ''' 00 1B.
        ''' </summary>
        Private mNumber As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property Number() As UShort
            Get
                Return SecPort.NetworkToHostOrder(mNumber)
            End Get
            Set(ByVal value As UShort)
                mNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorGetDateAndTime is 00 07.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_GetDateAndTime
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 3 bytes: Command 0-1, Index 2.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_GetFelicaCustomId
        Implements IVendorCommand
        Private mCommand As UShort
        ''' <summary>
        ''' A single byte needs no swap; CreateVendorGetFelicaCustomId(2) gives 00 0F 02.
        ''' </summary>
        Public Index As Byte
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' This is a three-byte packet of code then Index; CreateVendorGetMifareCustomId(1) gives 00 17
    ''' 01.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_GetMifareCustomId
        Implements IVendorCommand
        Private mCommand As UShort
        Public Index As Byte
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorGetSerialNumber is 00 05.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_GetSerialNumber
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorStatus is 00 0C.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_Status
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 3 bytes: Command 0-1, First 2. A single byte needs no order conversion, so it
    ''' stays a public field.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_GetUserId
        Implements IVendorCommand
        Private mCommand As UShort
        ''' <summary>
        ''' CreateVendorGetUserId(True) gives 00 12 01, and False gives 00 12 00.
        ''' </summary>
        Public First As Byte
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Same 8-byte layout as UserCommand_GetUserLog: Command 0-1, First 2, StartDate 3-6, Event 7.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_GetVendorLog
        Implements IVendorCommand
        Private mCommand As UShort
        Public First As Byte
        ''' <summary>
        ''' This starts at byte 3 and is unaligned; Pack:=1 keeps it there instead of moving it to
        ''' byte 4.
        ''' </summary>
        Private mStartDate As UInteger
        ''' <summary>
        ''' The brackets are needed because Event is a Visual Basic keyword; the factory fills it
        ''' from a LogType through CByte.
        ''' </summary>
        Public [Event] As Byte
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property StartDate() As UInteger
            Get
                Return SecPort.NetworkToHostOrder(mStartDate)
            End Get
            Set(ByVal value As UInteger)
                mStartDate = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorOpenKey is 00 08.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_OpenKey
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 8 bytes: Command 0-1, Number 2-3, Parameter 4-7. All three are swapped to
    ''' network order.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_SetCtrlParam
        Implements IVendorCommand
        Private mCommand As UShort
        Private mNumber As UShort
        ''' <summary>
        ''' CreateVendorSetCtrlParam(ParameterNumber.KeyOpenTime, 5) gives 10 00 00 17 00 00 00 05,
        ''' each multi-byte field in network order.
        ''' </summary>
        Private mParameter As UInteger
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property Number() As UShort
            Get
                Return SecPort.NetworkToHostOrder(mNumber)
            End Get
            Set(ByVal value As UShort)
                mNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property Parameter() As UInteger
            Get
                Return SecPort.NetworkToHostOrder(mParameter)
            End Get
            Set(ByVal value As UInteger)
                mParameter = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 6 bytes: Command 0-1, then the seconds count at 2-5 in network order.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_SetDateAndTime
        Implements IVendorCommand
        Private mCommand As UShort
        ''' <summary>
        ''' This holds whole seconds from constDateBase; 3600 goes out as 00 00 0E 10.
        ''' </summary>
        Private mSetDate As UInteger
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property SetDate() As UInteger
            Get
                Return SecPort.NetworkToHostOrder(mSetDate)
            End Get
            Set(ByVal value As UInteger)
                mSetDate = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Same 8-byte layout as the user variant: Command 0-1, Index 2, Service 3-4, Block 5, Offset
    ''' 6, Count 7.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_SetFelicaCustomId
        Implements IVendorCommand
        Private mCommand As UShort
        Public Index As Byte
        ''' <summary>
        ''' This sits at byte 3; a service of &amp;H090B goes out as 09 0B.
        ''' </summary>
        Private mService As UShort
        Public Block As Byte
        Public Offset As Byte
        Public Count As Byte
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property Service() As UShort
            Get
                Return SecPort.NetworkToHostOrder(mService)
            End Get
            Set(ByVal value As UShort)
                mService = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Same 13-byte layout as the user variant. Key occupies bytes 7-12 and needs at least 6 bytes.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_SetMifareCustomId
        Implements IVendorCommand
        Private mCommand As UShort
        Public Index As Byte
        Public Block As Byte
        Public Offset As Byte
        Public Count As Byte
        ''' <summary>
        ''' AuthMode is the MifareAuthMode value stored as one byte at offset 6, just before the
        ''' key.
        ''' </summary>
        Public AuthMode As Byte
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=6)> _
        Public Key As Byte()
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 18 bytes: Command 0-1, then SerialNumber 2-17 as raw ASCII bytes.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_SetSerialNumber
        Implements IVendorCommand
        Private mCommand As UShort
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=16)> _
        Public SerialNumber As Byte()
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Same 34-byte layout as UserCommand_SetUserId, with the ID field named UserId.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_SetUserId
        Implements IVendorCommand
        Private mCommand As UShort
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=16)> _
        Public UserId As Byte()
        Public IdSize As Byte
        Public IdMode As Byte
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=14)> _
        Public Reserved() As Byte
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorTestBuzzer is 00 1A.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_TestBuzzer
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateVendorTestLed is 00 19.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_TestLed
        Implements IVendorCommand
        Private mCommand As UShort

        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure


    ''' <summary>
    ''' The layout is 32 bytes: Command 0-1, then 30 raw ASCII bytes.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_LateralCommand
        Implements IVendorCommand
        Private mCommand As UShort
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
             SizeConst:=30)> _
        Public LateralCommand As Byte()
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure


    ''' <summary>
    ''' The two-byte packet from CreateVendorUpdateFirmware is FF FF.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure VendorCommand_UpdateFirmware
        Implements IVendorCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IVendorCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet 00 00, sent with CommandType.User.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_Status
        Implements IUserCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet is 00 02, and the reply carries the lock clock that MainModule.ReadClock
    ''' turns into a date.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_GetDateAndTime
        Implements IUserCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 6 bytes: Command 0-1, then the seconds count at 2-5 in network order.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_SetDateAndTime
        Implements IUserCommand
        Private mCommand As UShort
        ''' <summary>
        ''' This holds whole seconds since constDateBase; 86400 (one day) goes out as 00 01 51 80.
        ''' </summary>
        Private mSetDate As UInteger
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property SetDate() As UInteger
            Get
                Return SecPort.NetworkToHostOrder(mSetDate)
            End Get
            Set(ByVal value As UInteger)
                mSetDate = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 8 bytes: Command at 0-1, First at 2, StartDate at 3-6, Event at 7. StartDate
    ''' is unaligned, which only works because of Pack:=1.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_GetUserLog
        Implements IUserCommand
        Private mCommand As UShort
        ''' <summary>
        ''' A value of 1 asks for the first record and 0 asks for the next; the factory writes only
        ''' these two values.
        ''' </summary>
        Public First As Byte
        Private mStartDate As UInteger
        ''' <summary>
        ''' One byte of LogType flags; MainModule sets all five kinds in each request.
        ''' </summary>
        Public [Event] As Byte
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property StartDate() As UInteger
            Get
                Return SecPort.NetworkToHostOrder(mStartDate)
            End Get
            Set(ByVal value As UInteger)
                mStartDate = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateUserClearUserLog is 00 04.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_ClearUserLog
        Implements IUserCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 8 bytes: Command 0-1, Index 2, Service 3-4, Block 5, Offset 6, Count 7.
    ''' Service sits at an odd offset and is the only swapped field besides Command.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_SetFelicaCustomId
        Implements IUserCommand
        Private mCommand As UShort
        ''' <summary>
        ''' CreateUserSetFelicaCustomId(1, &amp;H090B, 2, 0, 16) gives 00 05 01 09 0B 02 00 10.
        ''' </summary>
        Public Index As Byte
        Private mService As UShort
        Public Block As Byte
        Public Offset As Byte
        Public Count As Byte
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property Service() As UShort
            Get
                Return SecPort.NetworkToHostOrder(mService)
            End Get
            Set(ByVal value As UShort)
                mService = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' This is a three-byte packet; CreateUserGetFelicaCustomId(0) gives 00 06 00.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_GetFelicaCustomId
        Implements IUserCommand
        Private mCommand As UShort
        Public Index As Byte
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateUserClearFelicaCustomId is 00 07.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_ClearFelicaCustomId
        Implements IUserCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Same 8-byte layout as the vendor variant; Number and Parameter are both swapped.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_SetCtrlParam
        Implements IUserCommand
        Private mCommand As UShort
        Private mNumber As UShort
        ''' <summary>
        ''' These are four bytes at offset 4; a parameter of 256 goes out as 00 00 01 00.
        ''' </summary>
        Private mParameter As UInteger
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property Number() As UShort
            Get
                Return SecPort.NetworkToHostOrder(mNumber)
            End Get
            Set(ByVal value As UShort)
                mNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property Parameter() As UInteger
            Get
                Return SecPort.NetworkToHostOrder(mParameter)
            End Get
            Set(ByVal value As UInteger)
                mParameter = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 4 bytes: Command 0-1, Number 2-3.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_GetCtrlParam
        Implements IUserCommand
        Private mCommand As UShort
        ''' <summary>
        ''' CreateUserGetCtrlParam(ParameterNumber.IdSize) gives the four bytes 10 01 00 28.
        ''' </summary>
        Private mNumber As UShort
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
        Public Property Number() As UShort
            Get
                Return SecPort.NetworkToHostOrder(mNumber)
            End Get
            Set(ByVal value As UShort)
                mNumber = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 34 bytes: Command 0-1, Id 2-17, IdSize 18, IdMode 19, Reserved 20-33. The
    ''' factory sets only Id, IdSize and IdMode.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_SetUserId
        Implements IUserCommand
        Private mCommand As UShort
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=16)> _
        Public Id As Byte()
        Public IdSize As Byte
        ''' <summary>
        ''' The factory fills this by narrowing the IdMode value with CByte, and IdSize is the raw
        ''' size byte given to it.
        ''' </summary>
        Public IdMode As Byte
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=14)> _
        Public Reserved() As Byte
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' This is a three-byte packet; CreateUserGetUserId(True) gives 00 0A 01.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_GetUserId
        Implements IUserCommand
        Private mCommand As UShort
        Public First As Byte
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' This shares the 34-byte SetUserId layout. CreateUserClearUserId fills only UserId, leaving
    ''' IdSize and IdMode at zero.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_ClearUserId
        Implements IUserCommand
        Private mCommand As UShort
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=16)> _
        Public UserId As Byte()
        Public IdSize As Byte
        Public IdMode As Byte
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=14)> _
        Public Reserved() As Byte
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet 00 0C; MainModule sends it once before registering each ID again.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_ClearUserIdAll
        Implements IUserCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet 00 0D; the reply's serial bytes are decoded as ASCII by MainModule.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_GetSerialNumber
        Implements IUserCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateUserGetCardInfo is 00 0E.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_GetCardInfo
        Implements IUserCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateUserClearRegist is 00 0F.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_ClearRegist
        Implements IUserCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 13 bytes: Command 0-1, Index 2, Block 3, Offset 4, Count 5, AuthMode 6, Key
    ''' 7-12. Key must hold at least 6 bytes or GetBytes fails.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_SetMifareCustomId
        Implements IUserCommand
        Private mCommand As UShort
        Public Index As Byte
        Public Block As Byte
        Public Offset As Byte
        Public Count As Byte
        ''' <summary>
        ''' One byte at offset 6, taken from a MifareAuthMode value by the factory.
        ''' </summary>
        Public AuthMode As Byte
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=6)> _
        Public Key As Byte()
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' This is a three-byte packet; CreateUserGetMifareCustomId(3) gives 00 11 03.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_GetMifareCustomId
        Implements IUserCommand
        Private mCommand As UShort
        Public Index As Byte
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateUserClearMifareCustomId is 00 12.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure UserCommand_ClearMifareCustomId
        Implements IUserCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements IUserCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet 00 10, sent with CommandType.Certificate.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateCommand_VendorPass1
        Implements ICertificateCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements ICertificateCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Same 18-byte layout as CertificateCommand_Pass2.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateCommand_VendorPass2
        Implements ICertificateCommand
        Private mCommand As UShort
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=8)> _
        Public ControlKey1 As Byte()
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=8)> _
        Public ControlKey2 As Byte()
        Public Property Command() As UShort Implements ICertificateCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Same 28-byte layout as CertificateCommand_SetCryptMode.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateCommand_VendorSetCryptMode
        Implements ICertificateCommand
        Private mCommand As UShort
        ''' <summary>
        ''' The vendor factory never sets Flags, so byte 2 goes out as 0.
        ''' </summary>
        Public Flags As Byte
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=8)> _
        Public ControlKey1 As Byte()
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=8)> _
        Public ControlKey2 As Byte()
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=8)> _
        Public ControlKey3 As Byte()
        ''' <summary>
        ''' This is the last byte, 27; EncryptCommand alone sends 1.
        ''' </summary>
        Public EncryptMode As Byte
        Public Property Command() As UShort Implements ICertificateCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateCertificateVendorGetCryptMode is 00 14.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateCommand_VendorGetCryptMode
        Implements ICertificateCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements ICertificateCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateCertificateVendorClearCryptMode is 00 12.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateCommand_VendorClearCryptMode
        Implements ICertificateCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements ICertificateCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet 00 00, built by CreateCertificatePass1.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateCommand_Pass1
        Implements ICertificateCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements ICertificateCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 18 bytes: Command 0-1, ControlKey1 2-9, ControlKey2 10-17. Each key needs at
    ''' least 8 bytes.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateCommand_Pass2
        Implements ICertificateCommand
        Private mCommand As UShort
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=8)> _
        Public ControlKey1 As Byte()
        ''' <summary>
        ''' ControlKey2 follows ControlKey1 directly, at bytes 10-17, with no padding between the
        ''' keys.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=8)> _
        Public ControlKey2 As Byte()

        Public Property Command() As UShort Implements ICertificateCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The layout is 28 bytes: Command 0-1, Flags 2, ControlKey1 3-10, ControlKey2 11-18,
    ''' ControlKey3 19-26, EncryptMode 27.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateCommand_SetCryptMode
        Implements ICertificateCommand
        Private mCommand As UShort
        Public Flags As Byte
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=8)> _
        Public ControlKey1 As Byte()
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=8)> _
        Public ControlKey2 As Byte()
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, _
         SizeConst:=8)> _
        Public ControlKey3 As Byte()
        Public EncryptMode As Byte
        Public Property Command() As UShort Implements ICertificateCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The two-byte packet from CreateCertificationGetCryptMode is 00 03.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Public Structure CertificateCommand_GetCryptMode
        Implements ICertificateCommand
        Private mCommand As UShort
        Public Property Command() As UShort Implements ICertificateCommand.Command
            Get
                Return SecPort.NetworkToHostOrder(mCommand)
            End Get
            Set(ByVal value As UShort)
                mCommand = SecPort.HostToNetworkOrder(value)
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The getter returns a copy, so changing the returned array never alters the stored key. The
    ''' setter throws ArgumentNullException for Nothing and ArgumentException for fewer than 8
    ''' bytes. Longer arrays are accepted, and only their first 8 bytes are copied. Both checks run
    ''' before the copy, so a rejected value leaves the old key intact.
    ''' </summary>
    Public Property SessionKey() As Byte()
        Get
            ' Clone returns an Object, so the result is cast back to Byte().
            Return CType(mSessionKey.Clone, Byte())
        End Get
        Set(ByVal value As Byte())
            If value Is Nothing Then
                Throw New ArgumentNullException
            End If
            If value.Length < mSessionKey.Length Then
                Throw New ArgumentException
            End If
            System.Array.Copy(value, mSessionKey, mSessionKey.Length)
        End Set
    End Property

    ''' <summary>
    ''' Same rules as SessionKey: a copy is returned, Nothing or fewer than 8 bytes is rejected, and
    ''' only the first 8 bytes are kept.
    ''' </summary>
    Public Property SessionIv() As Byte()
        Get
            Return CType(mSessionIv.Clone, Byte())
        End Get
        Set(ByVal value As Byte())
            If value Is Nothing Then
                Throw New ArgumentNullException
            End If
            If value.Length < mSessionIv.Length Then
                Throw New ArgumentException
            End If
            System.Array.Copy(value, mSessionIv, mSessionIv.Length)
        End Set
    End Property

    ''' <summary>
    ''' No validation is done; zero or negative values are stored unchanged.
    ''' </summary>
    Public Property Timeout() As Integer
        Get
            Return mTimeout
        End Get
        Set(ByVal value As Integer)
            mTimeout = value
        End Set
    End Property

    ''' <summary>
    ''' No validation is done; zero or negative values are stored unchanged.
    ''' </summary>
    Public Property RetryInterval() As Integer
        Get
            Return mRetryInterval
        End Get
        Set(ByVal value As Integer)
            mRetryInterval = value
        End Set
    End Property

    Public Property CommandType() As CommandType
        Get
            Return mCommandType
        End Get
        Set(ByVal value As CommandType)
            mCommandType = value
        End Set
    End Property

    ''' <summary>
    ''' This holds a boxed command structure, or Nothing for keep-alive and exit-communication
    ''' commands. GetBytes maps Nothing to Nothing.
    ''' </summary>
    Public Property Command() As ICommand
        Get
            ' This returns the boxed structure itself, so setting Command through one of the
            ' I*Command interfaces on the returned reference changes what GetBytes later marshals.
            Return mCommand
        End Get
        Set(ByVal value As ICommand)
            ' Any ICommand is accepted here; GetBytes later needs a structure that Marshal.SizeOf
            ' can measure.
            mCommand = value
        End Set
    End Property

    ''' <summary>
    ''' Create a CertificateCommand, GetCryptMode command.
    ''' </summary>
    ''' <returns>A SecCommandBuilder as a CertificateCommand.</returns>
    Public Shared Function CreateCertificationGetCryptMode() As SecCommandBuilder
        ' New on a structure zero-fills its value fields and leaves its array fields as Nothing
        ' until they are assigned.
        Dim c As New CertificateCommand_GetCryptMode
        ' Command must be assigned through the property, not the field, so that the code is
        ' converted to network order before marshalling.
        c.Command = CertificateCommand.GetCryptMode
        ' The structure is boxed into a copy when it is passed as ICommand, so every field must be
        ' set before this call; later changes to c would not reach the builder.
        Return New SecCommandBuilder(CommandType.Certificate, c)
    End Function

    ''' <summary>
    ''' Create a CertificateCommand, Pass1 command.
    ''' </summary>
    Public Shared Function CreateCertificatePass1() As SecCommandBuilder
        Dim c As New CertificateCommand_Pass1
        c.Command = CertificateCommand.Pass1
        Return New SecCommandBuilder(CommandType.Certificate, c)
    End Function

    ''' <summary>
    ''' Generate a CertificateCommand, Pass2 command.
    ''' </summary>
    ''' <returns>A SecCommandBuilder object</returns>
    Public Shared Function CreateCertificatePass2(ByVal k1 As CryptKey, _
                                      ByVal k2 As CryptKey) As SecCommandBuilder
        Dim c As New CertificateCommand_Pass2
        c.Command = CertificateCommand.Pass2
        ' ToByteArray must give at least 8 bytes for each key, or GetBytes fails when marshalling
        ' the ByValArray.
        c.ControlKey1 = k1.ToByteArray
        c.ControlKey2 = k2.ToByteArray
        Return New SecCommandBuilder(CommandType.Certificate, c)
    End Function

    ''' <summary>
    ''' This builds the 28-byte packet 00 02, a Flags byte, the three 8-byte keys in argument order,
    ''' and then the mode byte.
    ''' </summary>
    Public Shared Function CreateCertificateSetCryptMode(ByVal k1 As CryptKey, _
                                                ByVal k2 As CryptKey, _
                                                ByVal k3 As CryptKey, _
                                                ByVal encrypt As EncryptMode) As SecCommandBuilder
        Dim c As New CertificateCommand_SetCryptMode
        c.Command = CertificateCommand.SetCryptMode
        ' All three keys need at least 8 bytes. Flags is never set here, so its byte goes out as
        ' zero.
        c.ControlKey1 = k1.ToByteArray
        c.ControlKey2 = k2.ToByteArray
        c.ControlKey3 = k3.ToByteArray
        ' The flag combination goes out as one byte; EncryptCommand Or EncryptCert sends 3.
        c.EncryptMode = encrypt
        Return New SecCommandBuilder(CommandType.Certificate, c)
    End Function

    Public Shared Function CreateCertificateVendorClearCryptMode() As SecCommandBuilder
        Dim c As New CertificateCommand_VendorClearCryptMode
        c.Command = CertificateCommand.VendorClearCryptMode
        Return New SecCommandBuilder(CommandType.Certificate, c)
    End Function

    Public Shared Function CreateCertificateVendorGetCryptMode() As SecCommandBuilder
        Dim c As New CertificateCommand_VendorGetCryptMode
        c.Command = CertificateCommand.VendorGetCryptMode
        Return New SecCommandBuilder(CommandType.Certificate, c)
    End Function

    Public Shared Function CreateCertificateVendorPass1() As SecCommandBuilder
        Dim c As New CertificateCommand_VendorPass1
        c.Command = CertificateCommand.VendorPass1
        Return New SecCommandBuilder(CommandType.Certificate, c)
    End Function

    ''' <summary>
    ''' The keys are written in argument order: k1 goes to bytes 2-9 and k2 to bytes 10-17.
    ''' </summary>
    Public Shared Function CreateCertificateVendorPass2(ByVal k1 As CryptKey, _
                                      ByVal k2 As CryptKey) As SecCommandBuilder
        Dim c As New CertificateCommand_VendorPass2

        c.Command = CertificateCommand.VendorPass2
        ' Both keys need at least 8 bytes for marshalling.
        c.ControlKey1 = k1.ToByteArray
        c.ControlKey2 = k2.ToByteArray
        Return New SecCommandBuilder(CommandType.Certificate, c)

    End Function

    Public Shared Function CreateCertificateVendorSetCryptMode(ByVal k1 As CryptKey, _
                                                ByVal k2 As CryptKey, _
                                                ByVal k3 As CryptKey, _
                                                ByVal encrypt As EncryptMode) As SecCommandBuilder
        Dim c As New CertificateCommand_VendorSetCryptMode
        c.Command = CertificateCommand.VendorSetCryptMode
        ' The same rules apply as for the user-side set: three keys of at least 8 bytes, with
        ' Flags left at zero.
        c.ControlKey1 = k1.ToByteArray
        c.ControlKey2 = k2.ToByteArray
        c.ControlKey3 = k3.ToByteArray
        c.EncryptMode = encrypt
        Return New SecCommandBuilder(CommandType.Certificate, c)

    End Function

    Public Shared Function CreateUserClearFelicaCustomId() As SecCommandBuilder
        Dim c As New UserCommand_ClearFelicaCustomId
        c.Command = UserCommand.ClearFelicaCustomId
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    Public Shared Function CreateUserClearMifareCustomId() As SecCommandBuilder
        Dim c As New UserCommand_ClearMifareCustomId
        c.Command = UserCommand.ClearMifareCustomId
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    Public Shared Function CreateUserClearRegist() As SecCommandBuilder
        Dim c As New UserCommand_ClearRegist
        c.Command = UserCommand.ClearRegist
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    ''' <summary>
    ''' This removes one ID and is separate from CreateUserClearUserIdAll, which carries no ID at
    ''' all.
    ''' </summary>
    Public Shared Function CreateUserClearUserId(ByVal id As Cardid) As SecCommandBuilder
        Dim c As New UserCommand_ClearUserId
        c.Command = UserCommand.ClearUserId
        ' Only the ID is filled in; IdSize and IdMode go out as zero. Cardid.ToByteArray must give
        ' at least 16 bytes.
        c.UserId = id.ToByteArray
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    Public Shared Function CreateUserClearUserIdAll() As SecCommandBuilder
        Dim c As New UserCommand_ClearUserIdAll
        c.Command = UserCommand.ClearUserIdAll
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    Public Shared Function CreateUserClearUserLog() As SecCommandBuilder
        Dim c As New UserCommand_ClearUserLog
        c.Command = UserCommand.ClearUserLog
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    Public Shared Function CreateUserGetCardInfo() As SecCommandBuilder
        Dim c As New UserCommand_GetCardInfo
        c.Command = UserCommand.GetCardInfo
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    Public Shared Function CreateUserGetCtrlParam(ByVal number As ParameterNumber) As SecCommandBuilder
        Dim c As New UserCommand_GetCtrlParam
        c.Command = UserCommand.GetParam
        ' ParameterNumber widens to UShort and is then swapped to network order by the Number
        ' setter.
        c.Number = number
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    Public Shared Function CreateUserGetDateAndTime() As SecCommandBuilder
        Dim c As New UserCommand_GetDateAndTime
        c.Command = UserCommand.GetDateAndTime
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    ''' <summary>
    ''' Index is copied unchanged into byte 2, with no range check.
    ''' </summary>
    Public Shared Function CreateUserGetFelicaCustomId(ByVal index As Byte) As SecCommandBuilder
        Dim c As New UserCommand_GetFelicaCustomId
        c.Command = UserCommand.GetFelicaCustomId
        c.Index = index
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    Public Shared Function CreateUserGetMifareCustomId(ByVal index As Byte) As SecCommandBuilder
        Dim c As New UserCommand_GetMifareCustomId
        c.Command = UserCommand.GetMifareCustomId
        c.Index = index
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    Public Shared Function CreateUserGetSerialNumber() As SecCommandBuilder
        Dim c As New UserCommand_GetSerialNumber
        c.Command = UserCommand.GetSerialNumber
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    Public Shared Function CreateUserGetUserId(ByVal first As Boolean) As SecCommandBuilder
        Dim c As New UserCommand_GetUserId
        c.Command = UserCommand.GetUserId
        ' The flag goes out as a single byte: True sends 1 and False sends 0.
        If first Then
            c.First = 1
        Else
            c.First = 0
        End If
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    ''' <summary>
    ''' first and ev are the only inputs, so each call asks either for the first record or for the
    ''' next one under the given event mask.
    ''' </summary>
    Public Shared Function CreateUserGetUserLog(ByVal first As Boolean, ByVal ev As LogType) As SecCommandBuilder
        Dim c As New UserCommand_GetUserLog
        c.Command = UserCommand.GetUserLog
        If first Then
            c.First = 1
        Else
            c.First = 0
        End If
        ' StartDate is always zero from this factory. Zero is the same in either byte order.
        c.StartDate = 0
        ' CByte throws OverflowException for a LogType value outside 0 to 255.
        c.Event = CByte(ev)
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    ''' <summary>
    ''' Both numbers are swapped by their setters;
    ''' CreateUserSetCtrlParam(ParameterNumber.BuzzVolume, 3) gives 10 00 00 16 00 00 00 03.
    ''' </summary>
    Public Shared Function CreateUserSetCtrlParam(ByVal number As ParameterNumber, ByVal param As UInteger) As SecCommandBuilder
        Dim c As New UserCommand_SetCtrlParam
        c.Command = UserCommand.SetParam
        c.Number = number
        c.Parameter = param
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    Public Shared Function CreateUserSetDateAndTime(ByVal dt As Date) As SecCommandBuilder
        Dim c As New UserCommand_SetDateAndTime
        c.Command = UserCommand.SetDateAndTime

        ' The packet carries whole seconds since constDateBase. CUInt rounds half to even, so 90.5
        ' s becomes 90 and 91.5 s becomes 92. A date before constDateBase, or more than 4294967295
        ' s after it, throws OverflowException. Date subtraction ignores Kind, so dt must already
        ' be in the same time basis as constDateBase.
        Dim ts As TimeSpan = dt - constDateBase
        c.SetDate = CUInt(ts.TotalSeconds)
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    ''' <summary>
    ''' UserCommand, SetFelicaCustomId.
    ''' </summary>
    Public Shared Function CreateUserSetFelicaCustomId(ByVal index As Byte, _
                                             ByVal service As UInt16, _
                                             ByVal block As Byte, _
                                             ByVal offset As Byte, _
                                             ByVal count As Byte) As SecCommandBuilder
        Dim c As New UserCommand_SetFelicaCustomId
        c.Command = UserCommand.SetFelicaCustomId
        c.Index = index
        ' Service is the only multi-byte argument; its setter swaps it, while the Byte fields go
        ' out unchanged.
        c.Service = service
        c.Block = block
        c.Offset = offset
        c.Count = count
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    ''' <summary>
    ''' This builds the 13-byte packet: code 00 10, Index, Block, Offset, Count, AuthMode, and then
    ''' the 6 key bytes.
    ''' </summary>
    Public Shared Function CreateUserSetMifareCustomId(ByVal index As Byte, _
                                             ByVal block As Byte, _
                                             ByVal offset As Byte, _
                                             ByVal count As Byte, _
                                             ByVal authmode As MifareAuthMode, _
                                             ByVal key As MifareKey) As SecCommandBuilder
        Dim c As New UserCommand_SetMifareCustomId
        c.Command = UserCommand.SetMifareCustomId
        c.Index = index
        c.Block = block
        c.Offset = offset
        c.Count = count
        c.AuthMode = authmode
        ' MifareKey.ToByteArray must give at least 6 bytes to fill Key.
        c.Key = key.ToByteArray
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    ''' <summary>
    ''' With a FeliCa ID of size 8, the 16 ID bytes fill bytes 2-17, then 08 goes to byte 18 and the
    ''' mode byte to byte 19.
    ''' </summary>
    Public Shared Function CreateUserSetUserId(ByVal id As Cardid, _
                                                ByVal size As Byte, _
                                                ByVal mode As IdMode) As SecCommandBuilder
        Dim c As New UserCommand_SetUserId
        c.Command = UserCommand.SetUserId
        ' Cardid.ToByteArray must give at least 16 bytes. mode is narrowed with CByte, which
        ' throws OverflowException outside 0 to 255.
        c.Id = id.ToByteArray
        c.IdSize = size
        c.IdMode = CByte(mode)
        Return New SecCommandBuilder(CommandType.User, c)
    End Function


    Public Shared Function CreateUserStatus() As SecCommandBuilder
        Dim c As New UserCommand_Status
        c.Command = UserCommand.Status
        Return New SecCommandBuilder(CommandType.User, c)
    End Function

    ''' <summary>
    ''' The vendor factories below all follow the same steps: new structure, code through the
    ''' property, then wrap with CommandType.Vendor.
    ''' </summary>
    Public Shared Function CreateVendorClearCtrlParam() As SecCommandBuilder
        Dim c As New VendorCommand_ClearCtrlParam
        c.Command = VendorCommand.ClearCtrlParam
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorClearMifareCustomId() As SecCommandBuilder
        Dim c As New VendorCommand_ClearMifareCustomId
        c.Command = VendorCommand.ClearMifareCustomId
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorClearParamAll() As SecCommandBuilder
        Dim c As New VendorCommand_ClearParamAll
        c.Command = VendorCommand.ClearParamAll
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorClearRegist() As SecCommandBuilder
        Dim c As New VendorCommand_ClearRegist
        c.Command = VendorCommand.ClearRegist
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorClearUserIdAll() As SecCommandBuilder
        Dim c As New VendorCommand_ClearUserIdAll
        c.Command = VendorCommand.ClearUserIdAll
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorClearUserLog() As SecCommandBuilder
        Dim c As New VendorCommand_ClearUserLog
        c.Command = VendorCommand.ClearUserLog
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function


    Public Shared Function CreateVendorClearVendorLog() As SecCommandBuilder
        Dim c As New VendorCommand_ClearVendorLog
        c.Command = VendorCommand.ClearVendorLog
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorCloseKey() As SecCommandBuilder
        Dim c As New VendorCommand_CloseKey
        c.Command = VendorCommand.CloseKey
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorGetCardInfo() As SecCommandBuilder
        Dim c As New VendorCommand_GetCardInfo
        c.Command = VendorCommand.GetCardInfo
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    ''' <summary>
    ''' A plain UShort lets parameter numbers with no ParameterNumber name be requested.
    ''' </summary>
    Public Shared Function CreateVendorGetCtrlParam(ByVal number As UShort) As SecCommandBuilder
        Dim c As New VendorCommand_GetCtrlParam
        c.Command = VendorCommand.GetParam
        ' The UShort is swapped by the Number setter, so 9, which has no ParameterNumber name,
        ' gives 00 09 in bytes 2-3.
        c.Number = number
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorGetDateAndTime() As SecCommandBuilder
        Dim c As New VendorCommand_GetDateAndTime
        c.Command = VendorCommand.GetDateAndTime
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorGetFelicaCustomId(ByVal index As Byte) As SecCommandBuilder
        Dim c As New VendorCommand_GetFelicaCustomId
        ' The vendor code here is GetFelicaCustomIdParam (&HF), not a value from UserCommand.
        c.Command = VendorCommand.GetFelicaCustomIdParam
        c.Index = index
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorGetMifareCustomId(ByVal index As Byte) As SecCommandBuilder
        Dim c As New VendorCommand_GetMifareCustomId
        c.Command = VendorCommand.GetMifareCustomId
        c.Index = index
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorGetSerialNumber() As SecCommandBuilder
        Dim c As New VendorCommand_GetSerialNumber
        c.Command = VendorCommand.GetSerialNumber
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorStatus() As SecCommandBuilder
        Dim c As New VendorCommand_Status
        c.Command = VendorCommand.Status
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    ''' <summary>
    ''' This uses the same single-byte flag encoding as the user variant, with the vendor code
    ''' &amp;H12.
    ''' </summary>
    Public Shared Function CreateVendorGetUserId(ByVal first As Boolean) As SecCommandBuilder
        Dim c As New VendorCommand_GetUserId
        c.Command = VendorCommand.GetUserId
        If first Then
            c.First = 1
        Else
            c.First = 0
        End If
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorGetVendorLog(ByVal first As Boolean, ByVal ev As LogType) As SecCommandBuilder
        Dim c As New VendorCommand_GetVendorLog
        c.Command = VendorCommand.GetVendorLog
        If first Then
            ' The flag goes out as a single byte: True sends 1 and False sends 0.
            c.First = 1
        Else
            c.First = 0
        End If
        ' StartDate is always zero from this factory, and the event code must fit in one byte.
        c.StartDate = 0
        ' CByte throws OverflowException for a LogType value above 255, before any builder is
        ' created.
        c.Event = CByte(ev)
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorGetVersion() As SecCommandBuilder
        Dim c As New VendorCommand_GetVersion
        c.Command = VendorCommand.GetVersion
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorOpenKey() As SecCommandBuilder
        Dim c As New VendorCommand_OpenKey
        c.Command = VendorCommand.OpenKey
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    ''' <summary>
    ''' Unlike CreateVendorGetCtrlParam, this takes a ParameterNumber, so an unnamed number needs a
    ''' cast to be passed.
    ''' </summary>
    Public Shared Function CreateVendorSetCtrlParam(ByVal number As ParameterNumber, ByVal param As UInteger) As SecCommandBuilder
        Dim c As New VendorCommand_SetCtrlParam
        c.Command = VendorCommand.SetParam
        c.Number = number
        c.Parameter = param
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorSetDateAndTime(ByVal dt As Date) As SecCommandBuilder
        Dim c As New VendorCommand_SetDateAndTime
        c.Command = VendorCommand.SetDateAndTime
        ' Same conversion as the user command: whole seconds since constDateBase with banker's
        ' rounding. It throws OverflowException outside 0 to 4294967295 s.
        Dim ts As TimeSpan = dt - constDateBase
        ' A dt one hour after constDateBase gives 3600, sent as 00 00 0E 10.
        c.SetDate = CUInt(ts.TotalSeconds)
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorSetFelicaCustomId(ByVal index As Byte, _
                                             ByVal service As UInt16, _
                                             ByVal block As Byte, _
                                             ByVal offset As Byte, _
                                             ByVal count As Byte) As SecCommandBuilder
        Dim c As New VendorCommand_SetFelicaCustomId
        ' The vendor code here is SetFelicaCustomIdParam (&HE).
        c.Command = VendorCommand.SetFelicaCustomIdParam
        c.Index = index
        c.Service = service
        c.Block = block
        c.Offset = offset
        c.Count = count
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorSetMifareCustomId(ByVal index As Byte, _
                                             ByVal block As Byte, _
                                             ByVal offset As Byte, _
                                             ByVal count As Byte, _
                                             ByVal auth As MifareAuthMode, _
                                             ByVal key As MifareKey) As SecCommandBuilder
        Dim c As New VendorCommand_SetMifareCustomId
        c.Command = VendorCommand.SetMifareCustomId
        c.Index = index
        c.Block = block
        c.Offset = offset
        c.Count = count
        c.AuthMode = auth
        ' MifareKey.ToByteArray must give at least 6 bytes.
        c.Key = key.ToByteArray
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorSetSerialNumber(ByVal number As String) As SecCommandBuilder
        Dim c As New VendorCommand_SetSerialNumber
        c.Command = VendorCommand.SetSerialNumber
        Dim encoding As System.Text.Encoding = System.Text.Encoding.ASCII
        ' ASCII encoding gives one byte per character, and characters outside ASCII become "?".
        ' Fewer than 16 characters leave the array short of SizeConst, and GetBytes then fails.
        ' Nothing makes GetBytes of the encoding throw ArgumentNullException.
        c.SerialNumber = encoding.GetBytes(number)
        ' A 16-character serial fills bytes 2-17 exactly, one ASCII byte per character.
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorSetUserId(ByVal id As Cardid, _
                                                ByVal size As Byte, _
                                                ByVal mode As IdMode) As SecCommandBuilder
        Dim c As New VendorCommand_SetUserId
        c.Command = VendorCommand.SetUserId
        ' The card ID array must hold at least 16 bytes, and mode must fit in one byte.
        c.UserId = id.ToByteArray
        c.IdSize = size
        ' CByte throws OverflowException when the mode value does not fit in one byte, so no
        ' builder is returned in that case.
        c.IdMode = CByte(mode)
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorTestBuzzer() As SecCommandBuilder
        Dim c As New VendorCommand_TestBuzzer
        c.Command = VendorCommand.TestBuzzer
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorTestLed() As SecCommandBuilder
        Dim c As New VendorCommand_TestLed
        c.Command = VendorCommand.TestLed
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function


    Public Shared Function CreateVendorLateralCommand(ByVal command As String) As SecCommandBuilder
        Dim c As New VendorCommand_LateralCommand
        c.Command = VendorCommand.LateralCommand
        Dim encoding As System.Text.Encoding = System.Text.Encoding.ASCII
        ' ASCII encoding gives one byte per character, so the string needs at least 30 characters
        ' to fill the field. Nothing throws ArgumentNullException.
        c.LateralCommand = encoding.GetBytes(command)
        ' A command string of exactly 30 ASCII characters fills the field byte for byte.
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function

    Public Shared Function CreateVendorUpdateFirmware() As SecCommandBuilder
        Dim c As New VendorCommand_UpdateFirmware
        c.Command = VendorCommand.UpdateFirmware
        Return New SecCommandBuilder(CommandType.Vendor, c)
    End Function


    ''' <summary>
    ''' Keep alive command. There are no parameters.
    ''' </summary>
    Public Shared Function CreateKeepAlive() As SecCommandBuilder
        ' No command structure is attached, so GetBytes returns Nothing for this command.
        Return New SecCommandBuilder(CommandType.KeepAlive, Nothing)
    End Function

    ''' <summary>
    ''' Exit communication with the device.
    ''' </summary>
    Public Shared Function CreateExitCommunication() As SecCommandBuilder
        ' No command structure is attached, so GetBytes returns Nothing for this command.
        Return New SecCommandBuilder(CommandType.ExitCommunication, Nothing)
    End Function

    ''' <summary>
    ''' Turns a command structure into its packet bytes by marshalling it into unmanaged memory and
    ''' copying that back out. Multi-byte fields already hold network-order values, so the raw copy
    ''' is the wire layout. For Nothing it returns Nothing, which is what keep-alive and
    ''' exit-communication commands carry.
    ''' </summary>
    Public Shared Function GetBytes(ByVal command As SecCommandBuilder.ICommand) As Byte()
        ' On the Nothing path this stays unassigned, because that branch returns directly.
        Dim b() As Byte
        ' This reads as (command Is Nothing) = False, so the marshalling branch runs only for a
        ' real command.
        If command Is Nothing = False Then
            Dim bufferPointer As IntPtr = System.IntPtr.Zero
            ' Marshal.SizeOf measures the packed unmanaged layout of the boxed structure, not the
            ' managed object. For example, UserCommand_SetUserId gives 2 + 16 + 1 + 1 + 14 = 34
            ' bytes.
            Dim size As Integer = System.Runtime.InteropServices.Marshal.SizeOf(command)
            ' A VB upper bound of size - 1 gives exactly size elements, matching the block that is
            ' copied out.
            ReDim b(size - 1)

            Try
                bufferPointer = System.Runtime.InteropServices.Marshal.AllocHGlobal(size)
                ' Each ByValArray field must hold at least SizeConst elements. A key, card ID,
                ' serial number or lateral command that is too short makes StructureToPtr throw
                ' ArgumentException here. fDeleteOld is False because the freshly allocated block
                ' holds nothing that needs freeing. The block is cleared first from the new b, so
                ' bytes the structure leaves unset go out as zero.
                System.Runtime.InteropServices.Marshal.Copy(b, 0, bufferPointer, size)
                System.Runtime.InteropServices.Marshal.StructureToPtr(command, bufferPointer, False)
                ' The marshalled block is read back over the zeroed array; for
                ' UserCommand_GetUserId with First set to 1 the result is 00 0A 01.
                System.Runtime.InteropServices.Marshal.Copy(bufferPointer, b, 0, size)
            Catch ex As System.Exception
                ' A bare Throw rethrows the original exception with its stack trace, after the
                ' Finally block has freed the unmanaged memory.
                Throw
            Finally
                ' This runs whether the copy succeeds or throws, so the unmanaged block is never
                ' leaked. The Zero check covers AllocHGlobal failing before any pointer was
                ' assigned.
                If bufferPointer <> System.IntPtr.Zero Then
                    System.Runtime.InteropServices.Marshal.FreeHGlobal(bufferPointer)
                    bufferPointer = System.IntPtr.Zero
                End If
            End Try
            ' The array length always equals Marshal.SizeOf of the structure, so callers can rely
            ' on the fixed packet size.
            Return b
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Neither argument is checked. cmd may be Nothing, and the factories rely on this for the
    ''' parameterless commands.
    ''' </summary>
    Public Sub New(ByVal type As CommandType, ByVal cmd As SecCommandBuilder.ICommand)
        MyBase.New()
        ' Both values are stored as given; the factories pass a freshly boxed structure each time,
        ' so builders never share a command.
        mCommandType = type
        mCommand = cmd
    End Sub

End Class
