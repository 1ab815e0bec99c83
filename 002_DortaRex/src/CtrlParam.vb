' Holds a controller's settings as one object and moves them between that object and CSV or XML
' files. The constructor fills the adjustable settings from the Init constants through SetDefault,
' and some setters check ranges. The properties carry System.ComponentModel attributes so a
' property grid can group, label, hide, lock or hex-format them. Each device value is tagged with
' a SecCommandBuilder.ParameterNumber through the nested ParameterNumberAttribute. SaveCsv and
' SaveXml gather values in a Hashtable keyed by the Param constants, and both leave out SysCode
' and IdSize. LoadCsv and LoadXml restore only the adjustable settings through the setters, so
' range checks apply to file data, and a bad header raises FileFormatException through the
' overridable NewFileFormatException.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Drawing.Design
Imports System.ComponentModel

Public Class CtrlParam
#Region "=== INTERNAL USE ONLY ==="
	''' <summary>
	''' Root element name for XML and the exact text LoadCsv requires on the fourth line of a CSV
	''' file. Changing it makes files saved earlier fail to load.
	''' </summary>
	Protected Const HeaderName As String = "CylebexParameter_100"
	Protected Const HeaderSerialNumber As String = "SerialNumber"
	''' <summary>
	''' Attribute names that SaveXml writes on the XML root element. LoadXml never reads them back.
	''' </summary>
	Protected Const HeaderDate As String = "Date"
	Protected Const HeaderCompanyCode As String = "CompanyCode"
	''' <summary>
	''' Keys naming each value in both formats: CSV lines are key,value and XML Parameter elements
	''' hold the key in their Name attribute. The loaders match these exact strings, so renaming one
	''' stops older files from restoring that value.
	''' </summary>
	Protected Const ParamBatteryAlarmValue As String = "BatteryAlarmValue"
	Protected Const ParamBuzzVolume As String = "BuzzVolume"
	Protected Const ParamIdMode As String = "IdMode"
	Protected Const ParamKeyOpenTime As String = "KeyOpenTime"
	Protected Const ParamCtrlCardId As String = "CtrlCardId"
	Protected Const ParamCtrlCompanyCode As String = "CtrlCompanyCode"
	Protected Const ParamDoorOpenAlarmTime As String = "DoorOpenAlarmTime"
	Protected Const ParamModelId As String = "ModelId"
	Protected Const ParamModelSubId As String = "ModelSubId"
	Protected Const ParamRecordLogType As String = "RecordLogType"
	Protected Const ParamVersionMajor As String = "VersionMajor"
	Protected Const ParamVersionMinor As String = "VersionMinor"
	Protected Const ParamVersionRevision As String = "VersionRevision"
	''' <summary>
	''' Same text as HeaderSerialNumber. SaveXml writes the serial number both as a root attribute
	''' and as a Parameter element under this name.
	''' </summary>
	Protected Const ParamSerialNumber As String = "SerialNumber"
	Protected Const ParamBiosVersion As String = "BiosVersion"
	Protected Const ParamBiosDate As String = "BiosDate"
	Protected Const ParamPicDate As String = "PicDate"
	Protected Const ParamPicVersion As String = "PicVersion"
	Protected Const ParamDoorCloseWaitTime As String = "DoorCloseWaitTime"
	Protected Const ParamSolenoidErrorTime As String = "SolenoidErrorTime"
	Protected Const ParamSolenoidErrorVolt As String = "SolenoidErrorVolt"
	Protected Const ParamSolenoidWarningTime As String = "SolenoidWarningTime"
	Protected Const ParamSolenoidWarningVolt As String = "SolenoidWarningVolt"
	Protected Const ParamLedBlink As String = "LedBlink"
	Protected Const ParamLedBrightGreen As String = "LedBrightGreen"
	Protected Const ParamLedBrightRed As String = "LedBrightRed"
	Protected Const ParamBuzzerTone As String = "BuzzerTone"
	Protected Const ParamCardReadErrorVolt As String = "CardReadErrorVolt"
	''' <summary>
	''' Defaults applied by SetDefault. Each one that has a checked setter lies inside its range:
	''' 8000 is within 1000 to 59000 for KeyOpenTime, 30000 within the same range for
	''' DoorOpenAlarmTime, and 1000 within 100 to 5900 for DoorCloseWaitTime.
	''' </summary>
	Protected Const InitIdMode As IdMode = IdMode.MifareId
	Protected Const InitSysCode As UInt16 = &HFFFFUS
	Protected Const InitBuzzerVolume As Byte = 1
	Protected Const InitKeyOpenTime As UInt32 = 8000
	Protected Const InitDoorOpenAlarmTime As UInt32 = 30000
	''' <summary>
	''' Combines five LogType flags. The savers narrow RecordLogType with CByte, so any combination
	''' that is saved must fit in a byte.
	''' </summary>
	Protected Const InitRecordLogType As LogType = LogType.System Or LogType.Card Or _
		LogType.Key Or LogType.Door Or LogType.Other
	''' <summary>
	''' The byte defaults here and for the LEDs are &amp;H80, that is 128, roughly mid-range for 0
	''' to 255.
	''' </summary>
	Protected Const InitBatteryAlarmValue As Byte = &H80
	Protected Const InitCtrlCompanyCode As UInt16 = 0
	Protected Const InitLedBrightGreen As Byte = &H80
	Protected Const InitLedBrightRed As Byte = &H80
	Protected Const InitLedBlink As UInt16 = &H40
	Protected Const InitSolenoidWarningTime As UInt16 = 120
	Protected Const InitSolenoidWarningVolt As UInt16 = 1600
	Protected Const InitSolenoidErrorTime As UInt16 = 180
	Protected Const InitSolenoidErrorVolt As UInt16 = 1450
	Protected Const InitDoorCloseWaitTime As UInt32 = 1000
	Protected Const InitCardReadErrorVolt As UInt16 = 1350

	''' <summary>
	''' Inclusive bounds, in milliseconds, checked by the DoorCloseWaitTime, KeyOpenTime and
	''' DoorOpenAlarmTime setters. A value equal to a bound is accepted.
	''' </summary>
	Protected Const MinDoorCloseWaitTime As UInt32 = 100
	Protected Const MaxDoorCloseWaitTime As UInt32 = 5900
	Protected Const MinKeyOpenTime As UInt32 = 1000
	Protected Const MaxKeyOpenTime As UInt32 = 59000
	Protected Const MinDoorOpenTime As UInt32 = 1000
	Protected Const MaxDoorOpenTime As UInt32 = 59000

	''' <summary>
	''' Shared ReadOnly rather than Const, because a Const can only hold primitive values.
	''' SetDefault assigns it to mCtrlCardId.
	''' </summary>
	Protected Shared ReadOnly InitCtrlCardId As Cardid = Cardid.Empty()
#End Region

#Region "Default class value"
	''' <summary>
	''' Inclusive range for BuzzerTone. Because the type is Byte, the lower bound of 0 is always
	''' met, so only 73 through 255 are rejected.
	''' </summary>
	Protected Const MinBuzzerTone As Byte = 0
	Protected Const MaxBuzzerTone As Byte = 72
	Protected Const InitBuzzerTone As Byte = 37
#End Region

#Region "Value for nomal parameter"
	''' <summary>
	''' Backing fields. SetDefault does not touch the model, version, BIOS, PIC, serial number or
	''' IdSize fields. They start at zero or Nothing and change only through their setters.
	''' </summary>
	Private mModelId As UInt32
	Private mModelSubId As UInt32
	Private mVersionMajor As UInt32
	Private mVersionMinor As UInt32
	Private mVersionRevision As UInt32
	Private mIdMode As IdMode
	Private mSysCode As UInt16
	Private mBuzzVolume As Byte
	Private mKeyOpenTime As UInt32
	Private mDoorOpenAlarmTime As UInt32
	Private mRecordLogType As LogType
	Private mBatteryAlarmValue As Byte
	Private mCtrlCardId As Cardid
	Private mCtrlCompanyCode As UInt16
	Private mSerialNumber As String
	Private mLedBrightGreen As Byte
	Private mLedBrightRed As Byte
	Private mLedBlink As UInt16
	Private mBiosVersion As UInt32
	Private mBiosDate As UInt32
	Private mPicVersion As UInt32
	Private mPicDate As UInt32
	Private mSolenoidWarningTime As UInt16
	Private mSolenoidWarningVolt As UInt16
	Private mSolenoidErrorTime As UInt16
	Private mSolenoidErrorVolt As UInt16
	Private mDoorCloseWaitTime As UInt32
	Private mBuzzerTone As Byte
	Private mCardReadErrorVolt As UInt16
	Private mIdSize As Byte

	''' <summary>カード読み込み異常時の警告のための読み込み電圧を取得/設定します。</summary>
	<Category("電池消耗警告")> _
	<Description("電池消耗の警告とするカード読み込み電圧をミリボルト単位で設定します。")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.CardReadErrorVolt)> _
	<DisplayName("カード読み込み異常検出電圧")> _
	Overridable Property CardReadErrorVolt() As UInt16
		Get
			' Any UInt16 is stored, because this setter has no range check. Both loaders restore
			' the value by name.
			Return mCardReadErrorVolt
		End Get
		Set(ByVal value As UInt16)
			mCardReadErrorVolt = value
		End Set
	End Property

	''' <summary>ブザーの音程を取得/設定します。</summary>
	''' <value>0～72。</value>
	''' <returns>ブザーの音程。</returns>
	<Category("表示")> _
	<Description("ブザーの音程を設定します。")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.BuzzerTone)> _
	<DisplayName("ブザー音程")> _
	Overridable Property BuzzerTone() As Byte
		Get
			Return mBuzzerTone
		End Get
		Set(ByVal value As Byte)
			' Accepts 0 through 72.
			If value < MinBuzzerTone OrElse value > MaxBuzzerTone Then
				' The first argument becomes the exception's ParamName, and the message states the
				' allowed range; for example, 80 reports 0～72. The field keeps its previous value.
				Throw New ArgumentOutOfRangeException("ブザー音程", String.Format("{0}～{1}の範囲で入力してください。", _
					MinBuzzerTone, MaxBuzzerTone))
			End If
			mBuzzerTone = value
		End Set
	End Property

	''' <summary>閉扉後、施錠するまでの時間を取得/設定します。</summary>
	''' <value>100～5900ミリ秒。</value>
	''' <returns>閉扉後、施錠するまでの時間をミリ秒単位で取得します。</returns>
	<Category("動作")> _
	<Description("閉扉後、施錠するまでの時間をミリ秒単位で設定します。")> _
		<ParameterNumber(SecCommandBuilder.ParameterNumber.DoorCloseWaitTime)> _
		<DisplayName("施錠待機時間")> _
	Overridable Property DoorCloseWaitTime() As UInt32
		Get
			Return mDoorCloseWaitTime
		End Get
		Set(ByVal value As UInt32)
			' 50 or 6000 throws, while 100 and 5900 are stored. The loaders call this setter, so
			' an out-of-range value in a file stops loading at that line.
			If value < MinDoorCloseWaitTime OrElse value > MaxDoorCloseWaitTime Then
				Throw New ArgumentOutOfRangeException("施錠待機時間", String.Format("{0}～{1}の範囲で入力してください。", _
					MinDoorCloseWaitTime, MaxDoorCloseWaitTime))
			End If
			mDoorCloseWaitTime = value
		End Set
	End Property

	''' <summary>ソレノイドチャージ時間の警告及びエラーとする時間をミリ秒単位で取得/設定します。</summary>
	''' <value>0～65534ミリ秒（0は行わない）。</value>
	''' <returns>ソレノイドチャージ時間の警告及びエラーとなる時間をミリ秒単位で取得します。</returns>
	<Category("電池消耗事前警告")> _
		<Description("電池消耗の事前警告とするソレノイドのチャージ時間をミリ秒単位で設定します。")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.SolenoidWarningTime)> _
		<DisplayName("ソレノイド チャージ時間")>
	Overridable Property SolenoidWarningTime() As UInt16
		Get
			' No bounds are enforced here or on the other three solenoid values. The 0 that the
			' doc comment describes as not performed passes through unchanged.
			Return mSolenoidWarningTime
		End Get
		Set(ByVal value As UInt16)
			mSolenoidWarningTime = value
		End Set
	End Property

	''' <summary>ソレノイドチャージ電圧の警告及びエラーとする電圧を取得/設定します。</summary>
	''' <value>0～65534ミリボルト（0は行わない）。</value>
	''' <returns>ソレノイドチャージ電圧の警告及びエラーとなる電圧をミリボルト単位で取得します。</returns>
	<Category("電池消耗事前警告")> _
		<Description("電池消耗の事前警告とするソレノイドのチャージ電圧をミリボルト単位で設定します。")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.SolenoidWarningVolt)> _
		<DisplayName("ソレノイド チャージ電圧")>
	Overridable Property SolenoidWarningVolt() As UInt16
		Get
			Return mSolenoidWarningVolt
		End Get
		Set(ByVal value As UInt16)
			mSolenoidWarningVolt = value
		End Set
	End Property

	''' <summary>ソレノイドチャージ時間の警告及びエラーとする時間を取得/設定します。</summary>
	''' <value>0～65534ミリ秒（0は行わない）。</value>
	''' <returns>ソレノイドチャージ時間の警告及びエラーとしている時間をミリ秒単位で取得します。</returns>
	<Category("電池消耗警告")> _
		<Description("電池消耗の警告とするソレノイドのチャージ時間をミリ秒単位で設定します。")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.SolenoidErrorTime)> _
		<DisplayName("ソレノイド チャージ時間")>
	Overridable Property SolenoidErrorTime() As UInt16
		Get
			Return mSolenoidErrorTime
		End Get
		Set(ByVal value As UInt16)
			mSolenoidErrorTime = value
		End Set
	End Property

	''' <summary>ソレノイドチャージ電圧の警告及びエラーとする電圧を取得/設定します。</summary>
	''' <value>0～65534ミリボルト（0は行わない）。</value>
	''' <returns>ソレノイドチャージ電圧の警告及びエラーとしている電圧をミリボルト単位で取得します。</returns>
	<Category("電池消耗警告")> _
		<Description("電池消耗の警告とするソレノイドのチャージ電圧をミリボルト単位で設定します。")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.SolenoidErrorVolt)> _
		<DisplayName("ソレノイド チャージ電圧")>
	Overridable Property SolenoidErrorVolt() As UInt16
		Get
			Return mSolenoidErrorVolt
		End Get
		Set(ByVal value As UInt16)
			mSolenoidErrorVolt = value
		End Set
	End Property

	''' <summary>モデル ID。</summary>
	<[ReadOnly](True)> _
	<Category("コントローラー")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.ModelId)> _
	<DisplayName("モデル ID")>
	Overridable Property ModelId() As UInt32
		Get
			' ReadOnly(True) only locks the value in a property grid; code can still call the
			' setter. The shown loaders never assign these controller and firmware values.
			Return mModelId
		End Get
		Set(ByVal value As UInt32)
			mModelId = value
		End Set
	End Property

	''' <summary>モデル サブID。</summary>
	<[ReadOnly](True)> _
	<Category("コントローラー")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.ModelSubId)> _
	<DisplayName("モデル サブID")>
	Overridable Property ModelSubId() As UInt32
		Get
			Return mModelSubId
		End Get
		Set(ByVal value As UInt32)
			mModelSubId = value
		End Set
	End Property

	''' <summary>ファームウェアメジャー番号。</summary>
	<Category("ファームウェア2情報"), [ReadOnly](True), _
	ParameterNumber(SecCommandBuilder.ParameterNumber.VersionMajor), DisplayName("メジャー番号")>
	Overridable Property VersionMajor() As UInt32
		Get
			Return mVersionMajor
		End Get
		Set(ByVal value As UInt32)
			mVersionMajor = value
		End Set
	End Property

	''' <summary>ファームウェアマイナー番号。</summary>
	<Category("ファームウェア2情報"), [ReadOnly](True), _
	ParameterNumber(SecCommandBuilder.ParameterNumber.VersionMinor), DisplayName("マイナー番号")>
	Overridable Property VersionMinor() As UInt32
		Get
			Return mVersionMinor
		End Get
		Set(ByVal value As UInt32)
			mVersionMinor = value
		End Set
	End Property

	''' <summary>ファームウェアリビジョン番号。</summary>
	<Category("ファームウェア2情報"), [ReadOnly](True), _
	ParameterNumber(SecCommandBuilder.ParameterNumber.VersionRevision), DisplayName("リビジョン番号")>
	Overridable Property VersionRevision() As UInt32
		Get
			Return mVersionRevision
		End Get
		Set(ByVal value As UInt32)
			mVersionRevision = value
		End Set
	End Property

	''' <summary>ID運用モード。</summary>
	''' <value><see cref="IdMode"></see>列挙体を指定できます。</value>
	''' <returns>現在設定されている運用モード <see cref="IdMode"></see>、変更前であれば最後に取得した運用モード<see cref="IdMode"></see>を返します。</returns>
	''' <remarks>ID運用モードを設定したあとでは、管理カードIDmを取得することはできません。</remarks>
	<Category("動作")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.IdMode)> _
	<DisplayName("ID運用モード")>
	Overridable Property IdMode() As IdMode
		Get
			' Nothing checks that the value is a defined IdMode member. Both loaders assign
			' whatever integer the file holds.
			Return mIdMode
		End Get
		Set(ByVal value As IdMode)
			mIdMode = value
		End Set
	End Property

	''' <summary>IDサイズ。</summary>
	<Category("動作")> _
		<ParameterNumber(SecCommandBuilder.ParameterNumber.IdSize)> _
		<[ReadOnly](True)> _
		<DisplayName("IDサイズ")>
	Overridable Property IdSize() As Byte
		Get
			' SaveCsv and SaveXml do not write this value, and SetDefault does not reset it.
			Return mIdSize
		End Get
		Set(ByVal value As Byte)
			mIdSize = value
		End Set
	End Property

	''' <summary>FeliCaシステムコード。</summary>
	<Category("動作")> _
		<Description("Felicaカードを識別するシステムコードを設定します。")> _
		<ParameterNumber(SecCommandBuilder.ParameterNumber.SysCode)>
	<TypeConverter(GetType(UInt16HexConverter))> _
		<DisplayName("Felicaシステムコード")>
	Overridable Property SysCode() As UInt16
		Get
			' UInt16HexConverter shows this value in a property grid as four hex digits, so the
			' default &HFFFF appears as FFFF. Neither file format writes or reads it.
			Return mSysCode
		End Get
		Set(ByVal value As UInt16)
			mSysCode = value
		End Set
	End Property

	''' <summary>ブザー音のボリューム。</summary>
	<Category("動作")> _
		<Description("ブザー音のボリュームを0～255の256段階で設定します。")> _
		<DisplayName("ブザー音のボリューム")>
	<ParameterNumber(SecCommandBuilder.ParameterNumber.BuzzVolume)>
	Overridable Property BuzzVolume() As Byte
		Get
			' The full Byte range 0 to 255 is accepted, matching the 256 steps in the description.
			Return mBuzzVolume
		End Get
		Set(ByVal value As Byte)
			mBuzzVolume = value
		End Set
	End Property

	''' <summary>解錠時間。</summary>
	''' <value>1000～59000 (ミリ秒単位)</value>
	<Category("動作")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.KeyOpenTime)> _
	<Description("解錠後、開扉しないときの施錠するまでの時間をミリ秒単位で設定します。")>
	<DisplayName("解錠時間")>
	Overridable Property KeyOpenTime() As UInt32
		Get
			Return mKeyOpenTime
		End Get
		Set(ByVal value As UInt32)
			' The bounds 1000 and 59000 are inclusive. The loaders first convert the file text
			' with CUShort, so text above 65535 throws OverflowException before this check runs.
			If value < MinKeyOpenTime OrElse value > MaxKeyOpenTime Then
				Throw New ArgumentOutOfRangeException("解錠時間", String.Format("{0}～{1}の範囲で入力してください。", _
					MinKeyOpenTime, MaxKeyOpenTime))
			End If
			mKeyOpenTime = value
		End Set
	End Property

	''' <summary>ドア開放警告時間。</summary>
	''' <value>1000～59000 (ミリ秒単位)</value>
	<Category("動作")> _
	<Description("解錠・開扉後、閉扉せずに放置したときに出力する警告音の間隔をミリ秒単位で設定します。")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.DoorOpenAlarmTime)> _
	<DisplayName("開放警告時間")>
	Overridable Property DoorOpenAlarmTime() As UInt32
		Get
			Return mDoorOpenAlarmTime
		End Get
		Set(ByVal value As UInt32)
			' The check uses the MinDoorOpenTime and MaxDoorOpenTime pair. For example, the
			' default 30000 passes and 500 throws.
			If value < MinDoorOpenTime OrElse value > MaxDoorOpenTime Then
				Throw New ArgumentOutOfRangeException("解放警告時間", String.Format("{0}～{1}の範囲で入力してください。", _
					MinDoorOpenTime, MaxDoorOpenTime))
			End If
			mDoorOpenAlarmTime = value
		End Set
	End Property

	''' <summary>コントローラで記録するログの種類を取得/設定します。</summary>
	''' <value><see cref="LogType"></see>の組み合わせを指定できます。</value>
	''' <returns>設定されている記録するログの種類 <see cref="LogType"></see>、設定変更前であれば最後に取得あるいは設定した<see cref="LogType"></see>。</returns>
	<Category("動作")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.RecordLogType)> _
	<Editor(GetType(LogTypeEditor), GetType(UITypeEditor))> _
	<Description("コントローラで記録するログの種類を設定します。")>
	<DisplayName("記録するログの種類")>
	Overridable Property RecordLogType() As LogType
		Get
			' The value is stored as given. The Editor attribute lets a property grid edit the
			' flag combination through LogTypeEditor.
			Return mRecordLogType
		End Get
		Set(ByVal value As LogType)
			mRecordLogType = value
		End Set
	End Property

	''' <summary>電池電圧低下を知らせるアラームを出力する電圧または容量の閾値を設定します。</summary>
	<Category("動作"), Browsable(False)> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.BatteryAlarmValue)> _
	<DisplayName("電池電圧低下アラーム電圧")>
	Overridable Property BatteryAlarmValue() As Byte
		Get
			' Browsable(False) hides this value from a property grid, but both file formats still
			' save and load it.
			Return mBatteryAlarmValue
		End Get
		Set(ByVal value As Byte)
			mBatteryAlarmValue = value
		End Set
	End Property

	''' <summary>登録された管理カードのIDm。</summary>
	<Category("管理カード情報")> _
	<Description("登録した管理カードに記録されていたIDmを表示します。登録されていない場合は全て 00 となります。")> _
	<[ReadOnly](True)> _
	<DisplayName("管理カードIDm")>
	Overridable ReadOnly Property CtrlCardId() As Cardid
		Get
			' There is no setter. Apart from SetDefault installing InitCtrlCardId, nothing shown
			' changes mCtrlCardId, and the loaders skip the CtrlCardId key that the savers write.
			Return mCtrlCardId
		End Get
	End Property

	''' <summary>登録された管理カードのIDm上位。</summary>
	<Browsable(False)> _
	<Category("管理カード情報")> _
	<Description("登録した管理カードに記録されていたIDmを表示します。登録されていない場合は全て 00 となります。")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.CtrlCardIdUpper)> _
	<DisplayName("管理カードIDm 上位")>
	Overridable ReadOnly Property CtrlCardIdUpper() As UInt32
		Get
			' Reads bytes 0 to 3 of the card id's byte array as a UInt32 in the machine byte order
			' that BitConverter uses. On a little-endian machine, bytes 01 02 03 04 give
			' &H04030201.
			Dim bytes() As Byte = mCtrlCardId.ToByteArray()
			Return System.BitConverter.ToUInt32(bytes, 0)
		End Get
	End Property

	''' <summary>登録された管理カードのIDm下位。</summary>
	<Browsable(False)> _
	<Category("管理カード情報")> _
	<Description("登録した管理カードに記録されていたIDmを表示します。登録されていない場合は全て 00 となります。")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.CtrlCardIdLower)> _
	<DisplayName("管理カードIDm 下位")>
	Overridable ReadOnly Property CtrlCardIdLower() As UInt32
		Get
			' Works like CtrlCardIdUpper but reads bytes 4 to 7, so the array must hold at least 8
			' bytes or BitConverter throws. Together the two properties split the first eight
			' bytes into two numbered parameters.
			Dim bytes() As Byte = mCtrlCardId.ToByteArray()
			Return System.BitConverter.ToUInt32(bytes, 4)
		End Get
	End Property

	''' <summary>登録された管理カードに記録されていた企業番号。</summary>
	<Category("管理カード情報")> _
	<Description("登録した管理カードに記録されていた企業番号を表示します。登録されていない場合は 0000 となります。")> _
	<[ReadOnly](True)> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.CtrlCompanyCode)> _
	<DisplayName("企業番号")>
	Overridable Property CtrlCompanyCode() As UInt16
		Get
			' The savers write this value three ways: after 0x as four hex digits in the CSV first
			' line, as four hex digits on the XML root, and as a decimal Parameter value. Neither
			' loader restores it.
			Return mCtrlCompanyCode
		End Get
		Set(ByVal value As UInt16)
			mCtrlCompanyCode = value
		End Set
	End Property

	''' <summary>シリアル番号。</summary>
	<Browsable(False)> _
	Overridable Property SerialNumber() As String
		Get
			Return mSerialNumber
		End Get
		Set(ByVal value As String)
			' Length is checked before the characters, so a value that is too long reports the
			' length error even if it also holds bad characters.
			If value.Length > constBytesOfSerialNumber Then
				Throw New ArgumentException("シリアル番号は16文字以内で入力してください。")
			End If
			For i As Integer = 0 To value.Length - 1
				' Every character must appear in constSerialNumberChars. The first one that does
				' not throws and leaves the stored serial unchanged. An empty string passes both
				' checks.
				If constSerialNumberChars.Contains(value(i)) = False Then
					Throw New ArgumentException(String.Format("シリアル番号で使用可能な文字列は ""{0}"" です。", constSerialNumberChars))
				End If
			Next i
			mSerialNumber = value
		End Set
	End Property

	''' <summary>LEDを点灯するときの緑LEDの明るさ[0-255]。</summary>
	<Category("表示")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.LedBrightGreen)> _
	<Description("LEDを点灯するときの緑LEDの明るさを0～255の範囲で設定します。")> _
	<DisplayName("LED明るさ(緑)")>
	Overridable Property LedBrightGreen() As Byte
		Get
			' Any Byte is accepted, matching the 0 to 255 range in the description. The green and
			' red values are saved and loaded independently.
			Return mLedBrightGreen
		End Get
		Set(ByVal value As Byte)
			mLedBrightGreen = value
		End Set
	End Property

	''' <summary>LEDを点灯するときの赤LEDの明るさ[0-255]。</summary>
	<Category("表示")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.LedBrightRed)> _
	<Description("LEDを点灯するときの赤LEDの明るさを0～255の範囲で設定します。")> _
	<DisplayName("LED明るさ(赤)")>
	Overridable Property LedBrightRed() As Byte
		Get
			Return mLedBrightRed
		End Get
		Set(ByVal value As Byte)
			mLedBrightRed = value
		End Set
	End Property

	''' <summary>LEDを点滅表示するときの点灯時間[msec]。</summary>
	<Category("表示")> _
		<Description("LEDを点滅表示するときの点灯時間をミリ秒単位で設定します。")> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.LedBlink)> _
		<DisplayName("LED点滅発光時間")>
	Overridable Property LedBlink() As UInt16
		Get
			' Any UInt16 is stored; the default &H40 is 64.
			Return mLedBlink
		End Get
		Set(ByVal value As UInt16)
			mLedBlink = value
		End Set
	End Property

	''' <summary>BIOSバージョン。</summary>
	<DisplayName("バージョン")> _
		<[ReadOnly](True)> _
		<Category("ファームウェア1情報")> _
		<TypeConverter(GetType(UInt32HexConverter))> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.BiosVersion)> _
	Overridable Property BiosVersion() As UInt32
		Get
			' UInt32HexConverter shows this value as eight hex digits, and the savers also write
			' it with X8. For example, 255 appears as 000000FF in both places.
			Return mBiosVersion
		End Get
		Set(ByVal value As UInt32)
			mBiosVersion = value
		End Set
	End Property

	''' <summary>BIOS作成日付。</summary>
	<ParameterNumber(SecCommandBuilder.ParameterNumber.BiosDate)> _
	<[ReadOnly](True)> _
	<TypeConverter(GetType(UInt32HexConverter))> _
		<DisplayName("作成日")>
	<Category("ファームウェア1情報")> _
	Overridable Property BiosDate() As UInt32
		Get
			Return mBiosDate
		End Get
		Set(ByVal value As UInt32)
			mBiosDate = value
		End Set
	End Property

	''' <summary>PICバージョン。</summary>
	<DisplayName("バージョン")> _
		<[ReadOnly](True)> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.PicVersion)> _
	<TypeConverter(GetType(UInt32HexConverter))> _
	<Category("PIC情報")> _
	Overridable Property PicVersion() As UInt32
		Get
			' A property grid shows the PIC values in hex, but the savers store the UInt32 itself.
			' CStr then writes it as decimal text, unlike the BIOS values.
			Return mPicVersion
		End Get
		Set(ByVal value As UInt32)
			mPicVersion = value
		End Set
	End Property

	''' <summary>PIC作成日付。</summary>
	<DisplayName("作成日")> _
		<[ReadOnly](True)> _
		<TypeConverter(GetType(UInt32HexConverter))> _
	<ParameterNumber(SecCommandBuilder.ParameterNumber.PicDate)> _
		<Category("PIC情報")> _
	Overridable Property PicDate() As UInt32
		Get
			Return mPicDate
		End Get
		Set(ByVal value As UInt32)
			mPicDate = value
		End Set
	End Property

	''' <summary>パラメーターを初期化します。</summary>
	Overridable Sub SetDefault()
		' Writes the fields directly and bypasses the setter range checks. All the defaults lie
		' inside those ranges. The device information fields are left as they are, so calling this
		' again keeps values read earlier.
		mIdMode = InitIdMode
		mSysCode = InitSysCode
		mBuzzVolume = InitBuzzerVolume
		mKeyOpenTime = InitKeyOpenTime
		mDoorOpenAlarmTime = InitDoorOpenAlarmTime
		mRecordLogType = InitRecordLogType
		mBatteryAlarmValue = InitBatteryAlarmValue
		mCtrlCardId = InitCtrlCardId
		mCtrlCompanyCode = InitCtrlCompanyCode
		mLedBrightGreen = InitLedBrightGreen
		mLedBrightRed = InitLedBrightRed
		mLedBlink = InitLedBlink
		mSolenoidWarningTime = InitSolenoidWarningTime
		mSolenoidWarningVolt = InitSolenoidWarningVolt
		mSolenoidErrorTime = InitSolenoidErrorTime
		mSolenoidErrorVolt = InitSolenoidErrorVolt
		mDoorCloseWaitTime = InitDoorCloseWaitTime
		mBuzzerTone = InitBuzzerTone
		mCardReadErrorVolt = InitCardReadErrorVolt
	End Sub

	''' <summary>新しいインスタンスを初期化します。</summary>
	Sub New()
		' SetDefault is Overridable, so a derived class's override runs here, before that class's
		' own constructor body.
		SetDefault()
	End Sub

#End Region

#Region "File operation"
	''' <summary>パラメーターをCSV形式でファイルに保存します。</summary>
	''' <param name="filename">保存するファイル名。</param>
	Overridable Sub SaveCsv(ByVal filename As String)
		' Encoding.Default is the system ANSI code page, and LoadCsv reads with the same encoding.
		' The writer is closed only at the end of the method.
		Dim sw As StreamWriter = New StreamWriter(filename, False, System.Text.Encoding.Default)
		Dim dateNow As DateTime
		Dim key As String
		Dim value As String
		Dim params As Hashtable
		Dim format As String
		Dim line As String

		' 現在時間を取得する
		dateNow = DateTime.Now

		params = New Hashtable

		' The first line holds 0, the file type, the company code and the IdMode value, each hex
		' field after 0x, then 16 and the year, month, day, hour, minute and second. With an
		' IdMode value of 1 and company code 0, the line starts 0,0x0001,0x0000,0x01,16. LoadCsv
		' checks only the second field.
		format = _
			"{0},0x{1:X4},0x{2:X4},0x{3:X2},{4},{5},{6},{7},{8},{9},{10}"
		line = String.Format(format, _
			0, CUShort(CtrlParam.CtrlParamFileType.System), Me.CtrlCompanyCode, CInt(Me.IdMode), 16, _
			dateNow.Year, dateNow.Month, dateNow.Day, _
			dateNow.Hour, dateNow.Minute, dateNow.Second)
		' Lines two and three hold the serial number and a dash separator. LoadCsv skips both
		' without checking them, then requires HeaderName on line four.
		sw.WriteLine(line)
		sw.WriteLine(Me.SerialNumber)
		sw.WriteLine("----------------")
		sw.WriteLine(HeaderName)

		' Values are gathered in a Hashtable keyed by the Param names. Assigning the same key
		' twice would keep only the last value.
		params.Item(ParamBatteryAlarmValue) = CStr(Me.BatteryAlarmValue)
		params.Item(ParamBuzzVolume) = CStr(Me.BuzzVolume)
		params.Item(ParamIdMode) = CStr(Me.IdMode)
		params.Item(ParamKeyOpenTime) = CStr(Me.KeyOpenTime)
		params.Item(ParamCtrlCardId) = CType(Me.CtrlCardId, String)
		params.Item(ParamCtrlCompanyCode) = CStr(Me.CtrlCompanyCode)
		params.Item(ParamDoorOpenAlarmTime) = CStr(Me.DoorOpenAlarmTime)
		params.Item(ParamModelId) = CStr(Me.ModelId)
		params.Item(ParamModelSubId) = CStr(Me.ModelSubId)
		' RecordLogType is narrowed with CByte, so a flag combination above 255 throws
		' OverflowException here before anything is written after the header.
		params.Item(ParamRecordLogType) = CStr(CByte(Me.RecordLogType))
		params.Item(ParamVersionMajor) = CStr(Me.VersionMajor)
		params.Item(ParamVersionMinor) = CStr(Me.VersionMinor)
		params.Item(ParamVersionRevision) = CStr(Me.VersionRevision)
		params.Item(ParamSerialNumber) = Me.SerialNumber
		params.Item(ParamBiosVersion) = Me.BiosVersion.ToString("X8")
		params.Item(ParamBiosDate) = Me.BiosDate.ToString("X8")
		' From here on, values go in as their own numeric types, and CStr in the write loop turns
		' them into decimal text. BiosVersion and BiosDate above are stored as X8 hex strings
		' instead.
		params.Item(ParamPicDate) = Me.PicDate
		params.Item(ParamPicVersion) = Me.PicVersion
		params.Item(ParamDoorCloseWaitTime) = Me.DoorCloseWaitTime
		params.Item(ParamSolenoidErrorTime) = Me.SolenoidErrorTime
		params.Item(ParamSolenoidErrorVolt) = Me.SolenoidErrorVolt
		params.Item(ParamSolenoidWarningTime) = Me.SolenoidWarningTime
		params.Item(ParamSolenoidWarningVolt) = Me.SolenoidWarningVolt
		params.Item(ParamLedBlink) = Me.LedBlink
		params.Item(ParamLedBrightGreen) = Me.LedBrightGreen
		params.Item(ParamLedBrightRed) = Me.LedBrightRed
		params.Item(ParamBuzzerTone) = Me.BuzzerTone
		params.Item(ParamCardReadErrorVolt) = Me.CardReadErrorVolt

		' Hashtable enumeration does not follow insertion order, so the parameter lines come out
		' in an unspecified order. Both loaders match by name, so the order does not affect them.
		For Each key In params.Keys
			value = CStr(params.Item(key))
			line = String.Format("{0},{1}", key, value)
			sw.WriteLine(line)
		Next
		sw.Close()
	End Sub

	''' <summary>パラメーターをXML形式のファイルに保存します。</summary>
	''' <param name="filename">保存するファイル名。</param>
	Overridable Sub SaveXml(ByVal filename As String)
		Dim xmldoc As XmlDocument = New XmlDocument
		Dim declarationNode As XmlDeclaration = xmldoc.CreateXmlDeclaration("1.0", "utf-8", Nothing)
		Dim headerNode As XmlNode
		Dim attribute As XmlAttribute
		Dim elementNode As XmlNode
		Dim params As Hashtable = New Hashtable
		Dim key As String
		Dim value As String

		xmldoc.AppendChild(declarationNode)

		' The root element uses HeaderName, which LoadXml looks up to find the parameters. A file
		' without this root makes LoadXml throw FileFormatException.
		headerNode = xmldoc.CreateElement(HeaderName)

		attribute = xmldoc.CreateAttribute(HeaderDate)
		' The date text uses the current culture's long date and time formats and is never parsed
		' back. Now is read twice, so the date and the time come from two separate clock readings.
		attribute.Value = Now.ToLongDateString & " " & Now.ToLongTimeString
		headerNode.Attributes.Append(attribute)

		attribute = xmldoc.CreateAttribute(ParamSerialNumber)
		attribute.Value = Me.SerialNumber
		headerNode.Attributes.Append(attribute)

		attribute = xmldoc.CreateAttribute(HeaderCompanyCode)
		' The company code is written as four uppercase hex digits; for example, 26 becomes 001A.
		attribute.Value = Me.CtrlCompanyCode.ToString("X4")
		headerNode.Attributes.Append(attribute)

		xmldoc.AppendChild(headerNode)

		' This is the same Hashtable fill as in SaveCsv. The two lists must be kept in step so
		' both formats carry the same keys and value formats.
		params.Item(ParamBatteryAlarmValue) = CStr(Me.BatteryAlarmValue)
		params.Item(ParamBuzzVolume) = CStr(Me.BuzzVolume)
		params.Item(ParamIdMode) = CStr(Me.IdMode)
		params.Item(ParamKeyOpenTime) = CStr(Me.KeyOpenTime)
		params.Item(ParamCtrlCardId) = CType(Me.CtrlCardId, String)
		params.Item(ParamCtrlCompanyCode) = CStr(Me.CtrlCompanyCode)
		params.Item(ParamDoorOpenAlarmTime) = CStr(Me.DoorOpenAlarmTime)
		params.Item(ParamModelId) = CStr(Me.ModelId)
		params.Item(ParamModelSubId) = CStr(Me.ModelSubId)
		params.Item(ParamRecordLogType) = CStr(CByte(Me.RecordLogType))
		params.Item(ParamVersionMajor) = CStr(Me.VersionMajor)
		params.Item(ParamVersionMinor) = CStr(Me.VersionMinor)
		params.Item(ParamVersionRevision) = CStr(Me.VersionRevision)
		params.Item(ParamSerialNumber) = Me.SerialNumber
		params.Item(ParamBiosVersion) = Me.BiosVersion.ToString("X8")
		params.Item(ParamBiosDate) = Me.BiosDate.ToString("X8")
		params.Item(ParamPicDate) = Me.PicDate
		params.Item(ParamPicVersion) = Me.PicVersion
		params.Item(ParamDoorCloseWaitTime) = Me.DoorCloseWaitTime
		params.Item(ParamSolenoidErrorTime) = Me.SolenoidErrorTime
		params.Item(ParamSolenoidErrorVolt) = Me.SolenoidErrorVolt
		params.Item(ParamSolenoidWarningTime) = Me.SolenoidWarningTime
		params.Item(ParamSolenoidWarningVolt) = Me.SolenoidWarningVolt
		params.Item(ParamLedBlink) = Me.LedBlink
		params.Item(ParamLedBrightGreen) = Me.LedBrightGreen
		params.Item(ParamLedBrightRed) = Me.LedBrightRed
		params.Item(ParamBuzzerTone) = Me.BuzzerTone
		params.Item(ParamCardReadErrorVolt) = Me.CardReadErrorVolt

		' Each entry becomes a Parameter child of the root with Name and Value attributes. For
		' example, the default tone gives Name BuzzerTone and Value 37.
		For Each key In params.Keys
			value = CStr(params.Item(key))
			elementNode = xmldoc.CreateElement("Parameter")

			attribute = xmldoc.CreateAttribute("Name")
			attribute.Value = key
			elementNode.Attributes.Append(attribute)

			attribute = xmldoc.CreateAttribute("Value")
			attribute.Value = value
			elementNode.Attributes.Append(attribute)

			headerNode.AppendChild(elementNode)
		Next
		xmldoc.Save(filename)
	End Sub

	''' <summary>
	''' File type number stored in the second field of a CSV file's first line. LoadCsv accepts only
	''' System, whose value is 1.
	''' </summary>
	Public Enum CtrlParamFileType As UInt16
		None = 0
		[System] = 1
		[User] = 2
	End Enum

	''' <summary>パラメーターをファイルから読み込みます。</summary>
	''' <param name="filename">読み込むファイル名。</param>
	Overridable Sub LoadCsv(ByVal filename As String)
		Dim infos() As String
		Dim line As String
		Dim sepChar(0) As Char
		' The reader is opened before the Try, so a missing file throws before Finally is reached.
		' Once inside the Try, Finally closes the reader on every exit path.
		Dim sr As StreamReader = New StreamReader(filename, System.Text.Encoding.Default)
		sepChar(0) = ","c
		Try
			line = sr.ReadLine

			Dim fileType As CtrlParamFileType = CtrlParamFileType.None
			' The line is split on commas. A first line with only one field leaves fileType as
			' None, and the file is rejected. A second field that is not hex, with or without 0x,
			' throws FormatException from Convert.ToUInt16.
			infos = line.Split(sepChar)
			If infos.Length >= 2 Then
				Dim val As UInt16 = Convert.ToUInt16(infos(1), 16)
				' IsDefined turns numbers outside the enum, such as 0x0005, into None. 0x0002
				' (User) is defined but is still rejected below.
				If System.Enum.IsDefined(GetType(CtrlParamFileType), val) Then
					fileType = CType(val, CtrlParamFileType)
				End If
			End If

			If fileType <> CtrlParamFileType.System Then
				Throw NewFileFormatException()
			End If

			' Skips the serial number line and the separator line that SaveCsv writes, so the
			' serial number is not restored.
			line = sr.ReadLine
			line = sr.ReadLine

			Dim header As String = sr.ReadLine
			If header <> HeaderName Then
				Throw NewFileFormatException()
			End If

			' The remaining lines are applied in file order through the setters. If a later line
			' throws, the settings from earlier lines are already in place.
			Do While sr.EndOfStream = False
				line = sr.ReadLine
				infos = line.Split(sepChar)
				' Lines with fewer than two fields, such as blank lines, are skipped. Fields are
				' trimmed, so a line like KeyOpenTime , 8000 still matches.
				If infos.Length >= 2 Then
					For i As Integer = 0 To infos.Length - 1
						infos(i) = infos(i).Trim
					Next
					' Only adjustable settings are restored. Device information keys written by
					' SaveCsv, and any unknown keys, fall through without effect. Fields after the
					' second are ignored.
					Select Case infos(0)
						Case ParamBatteryAlarmValue
							BatteryAlarmValue = CByte(infos(1))
						Case ParamBuzzVolume
							BuzzVolume = CByte(infos(1))
						Case ParamIdMode
							IdMode = CInt(infos(1))
						Case ParamKeyOpenTime
							KeyOpenTime = CUShort(infos(1))
						Case ParamDoorOpenAlarmTime
							DoorOpenAlarmTime = CUShort(infos(1))
						Case ParamRecordLogType
							' The text is parsed as an Integer and then narrowed to a Byte, so
							' values above 255 throw OverflowException. The Byte is then widened
							' to LogType.
							RecordLogType = CByte(CInt(infos(1)))
						Case ParamDoorCloseWaitTime
							DoorCloseWaitTime = CUInt(infos(1))
						Case ParamSolenoidErrorTime
							SolenoidErrorTime = CUShort(infos(1))
						Case ParamSolenoidErrorVolt
							SolenoidErrorVolt = CUShort(infos(1))
						Case ParamSolenoidWarningTime
							SolenoidWarningTime = CUShort(infos(1))
						Case ParamSolenoidWarningVolt
							SolenoidWarningVolt = CUShort(infos(1))
						Case ParamLedBlink
							LedBlink = CUShort(infos(1))
						Case ParamLedBrightGreen
							LedBrightGreen = CByte(infos(1))
						Case ParamLedBrightRed
							LedBrightRed = CByte(infos(1))
						Case ParamBuzzerTone
							BuzzerTone = CByte(infos(1))
						Case ParamCardReadErrorVolt
							CardReadErrorVolt = CUShort(infos(1))
					End Select
				End If
			Loop
		Finally
			sr.Close()
		End Try
	End Sub

	''' <summary>パラメーターをXML形式のファイルから読み込みます。</summary>
	''' <param name="filename">読み込むファイル名。</param>
	Overridable Sub LoadXml(ByVal filename As String)
		Dim xmldoc As XmlDocument = New XmlDocument
		Dim root As XmlNode
		Dim children As XmlNode
		Dim name As XmlAttribute
		Dim value As XmlAttribute

		' With no resolver, external DTDs and entities that the file refers to are not fetched.
		xmldoc.XmlResolver = Nothing
		xmldoc.Load(filename)

		' A bare name finds the root only when the root element is named HeaderName. Any other
		' root makes this Nothing, and the file is rejected.
		root = xmldoc.SelectSingleNode(HeaderName)
		If root IsNot Nothing Then
			For Each children In root.ChildNodes
				name = children.Attributes("Name")
				value = children.Attributes("Value")
				' Children missing either attribute are skipped. The same key set as LoadCsv is
				' restored, and a later element with the same Name overwrites an earlier one.
				If name IsNot Nothing AndAlso value IsNot Nothing Then
					Select Case name.Value
						Case ParamBatteryAlarmValue
							BatteryAlarmValue = CByte(value.Value)
						Case ParamBuzzVolume
							BuzzVolume = CByte(value.Value)
						Case ParamIdMode
							IdMode = CInt(value.Value)
						Case ParamKeyOpenTime
							KeyOpenTime = CUShort(value.Value)
						Case ParamDoorOpenAlarmTime
							DoorOpenAlarmTime = CUShort(value.Value)
						Case ParamRecordLogType
							RecordLogType = CByte(CInt(value.Value))
						Case ParamDoorCloseWaitTime
							DoorCloseWaitTime = CUInt(value.Value)
						Case ParamSolenoidErrorTime
							SolenoidErrorTime = CUShort(value.Value)
						Case ParamSolenoidErrorVolt
							SolenoidErrorVolt = CUShort(value.Value)
						Case ParamSolenoidWarningTime
							SolenoidWarningTime = CUShort(value.Value)
						Case ParamSolenoidWarningVolt
							SolenoidWarningVolt = CUShort(value.Value)
						Case ParamLedBlink
							LedBlink = CUShort(value.Value)
						Case ParamLedBrightGreen
							LedBrightGreen = CByte(value.Value)
						Case ParamLedBrightRed
							LedBrightRed = CByte(value.Value)
						Case ParamBuzzerTone
							BuzzerTone = CByte(value.Value)
						Case ParamCardReadErrorVolt
							CardReadErrorVolt = CUShort(value.Value)
					End Select
				End If
			Next
		Else
			Throw Me.NewFileFormatException
		End If
	End Sub
#End Region

	''' <summary>
	''' Single place where both loaders create the format error. A derived class can override it to
	''' return a FileFormatException subclass with its own message.
	''' </summary>
	Protected Overridable Function NewFileFormatException() As FileFormatException
		Return New FileFormatException()
	End Function


	''' <summary>ファイル形式が不正であることを知らせます。</summary>
	Public Class FileFormatException
		Inherits Exception

		''' <summary>新しいインスタンスを初期化します。</summary>
		Sub New()
			' Default message, stating that the parameter file format is invalid, used by
			' NewFileFormatException.
			MyBase.New("パラメーターのファイルフォーマットが不正です。")
		End Sub

		''' <summary>新しいインスタンスを初期化します。</summary>
		Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub
	End Class

	''' <summary>UInt16の値を16進数文字列と相互に変換します。</summary>
	Protected Class UInt16HexConverter
		Inherits TypeConverter

		''' <summary>UInt16HexConverterクラスの新しいインスタンスを初期化します。</summary>
		<DebuggerNonUserCode()> _
		Sub New()

		End Sub

		''' <summary>このコンバーターが、提供されている型コンテキストを使用して指定された型の値を、このコンバーターの型に変換することが可能かどうかを返します。</summary>
		''' <param name="context"><see cref="T:System.ComponentModel.ITypeDescriptorContext"/>。</param>
		''' <param name="sourceType">変換する型。</param>
		Overloads Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
			' String is the only source type added here; all others defer to TypeConverter.
			If sourceType Is GetType(String) Then
				Return True
			End If
			Return MyBase.CanConvertFrom(context, sourceType)
		End Function

		''' <summary>このコンバーターが、提供されている型コンテキストを使用して、このコンバーターの型を指定された型に変換することが可能かどうかを返します。</summary>
		''' <param name="context"><see cref="T:System.ComponentModel.ITypeDescriptorContext"/>。</param>
		''' <param name="destinationType">変換する型。</param>
		Overloads Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
			If destinationType Is GetType(String) Then
				Return True
			End If
			Return MyBase.CanConvertTo(context, destinationType)
		End Function

		''' <summary>指定された値を、コンバーターの型に変換します。</summary>
		''' <param name="context"><see cref="T:System.ComponentModel.ITypeDescriptorContext"/>。</param>
		''' <param name="culture"><see cref="T:System.Globalization.CultureInfo"/>。</param>
		''' <param name="value">変換する値。</param>
		Overloads Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
			If value IsNot Nothing AndAlso value.GetType Is GetType(String) Then
				' Parses in base 16: FFFF gives 65535 and 0x1A gives 26. Non-hex text throws
				' FormatException, and values above FFFF throw OverflowException.
				Return Convert.ToUInt16(CStr(value), 16)
			End If
			Return MyBase.ConvertFrom(context, culture, value)
		End Function

		''' <summary>指定された値オブジェクトを指定した型に変換します。</summary>
		''' <param name="context"><see cref="T:System.ComponentModel.ITypeDescriptorContext"/>。</param>
		''' <param name="culture"><see cref="T:System.Globalization.CultureInfo"/>。</param>
		''' <param name="value">変換するオブジェクト。</param>
		''' <param name="destinationType">変換するオブジェクトの型。</param>
		Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
			If value IsNot Nothing AndAlso destinationType Is GetType(String) Then
				' CUShort followed by X4 pads to four uppercase digits; for example, 26 becomes
				' 001A.
				Return CUShort(value).ToString("X4")
			End If
			Return MyBase.ConvertTo(context, culture, value, destinationType)
		End Function
	End Class

	''' <summary>UInt32の値を16進数文字列と相互に変換します。</summary>
	Protected Class UInt32HexConverter
		Inherits TypeConverter

		''' <summary>UInt32HexConverterクラスの新しいインスタンスを初期化します。</summary>
		<DebuggerNonUserCode()> _
		Sub New()

		End Sub

		''' <summary>このコンバーターが、提供されている型コンテキストを使用して指定された型の値を、このコンバーターの型に変換することが可能かどうかを返します。</summary>
		''' <param name="context"><see cref="T:System.ComponentModel.ITypeDescriptorContext"/>。</param>
		''' <param name="sourceType">変換する型。</param>
		Overloads Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
			' As in UInt16HexConverter, String is the only source type handled here.
			If sourceType Is GetType(String) Then
				Return True
			End If
			Return MyBase.CanConvertFrom(context, sourceType)
		End Function

		''' <summary>このコンバーターが、提供されている型コンテキストを使用して、このコンバーターの型を指定された型に変換することが可能かどうかを返します。</summary>
		''' <param name="context"><see cref="T:System.ComponentModel.ITypeDescriptorContext"/>。</param>
		''' <param name="destinationType">変換する型。</param>
		Overloads Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
			If destinationType Is GetType(String) Then
				Return True
			End If
			Return MyBase.CanConvertTo(context, destinationType)
		End Function

		''' <summary>指定された値を、コンバーターの型に変換します。</summary>
		''' <param name="context"><see cref="T:System.ComponentModel.ITypeDescriptorContext"/>。</param>
		''' <param name="culture"><see cref="T:System.Globalization.CultureInfo"/>。</param>
		''' <param name="value">変換する値。</param>
		Overloads Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
			If value IsNot Nothing AndAlso value.GetType Is GetType(String) Then
				' Uses the same base-16 parse for UInt32; for example, 000000FF gives 255.
				Return Convert.ToUInt32(CStr(value), 16)
			End If
			Return MyBase.ConvertFrom(context, culture, value)
		End Function

		''' <summary>指定された値オブジェクトを指定した型に変換します。</summary>
		''' <param name="context"><see cref="T:System.ComponentModel.ITypeDescriptorContext"/>。</param>
		''' <param name="culture"><see cref="T:System.Globalization.CultureInfo"/>。</param>
		''' <param name="value">変換するオブジェクト。</param>
		''' <param name="destinationType">変換するオブジェクトの型。</param>
		Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
			' Only a value whose runtime type is exactly UInt32 is formatted here. Anything else
			' goes to TypeConverter's default conversion.
			If value IsNot Nothing AndAlso value.GetType Is GetType(UInt32) AndAlso destinationType Is GetType(String) Then
				Return CUInt(value).ToString("X8")
			End If
			Return MyBase.ConvertTo(context, culture, value, destinationType)
		End Function
	End Class

	''' <summary>
	''' Ties a property to a SecCommandBuilder.ParameterNumber by storing the number given where the
	''' attribute is applied and exposing it read-only. Properties without it, such as SerialNumber,
	''' carry no parameter number.
	''' </summary>
	Public Class ParameterNumberAttribute
		Inherits Attribute
		Private mParameterNumber As SecCommandBuilder.ParameterNumber

		Sub New(ByVal num As SecCommandBuilder.ParameterNumber)
			mParameterNumber = num
		End Sub

		Public ReadOnly Property ParameterNumber() As SecCommandBuilder.ParameterNumber
			Get
				Return mParameterNumber
			End Get
		End Property
	End Class

End Class
