Imports System
Imports System.ComponentModel


''' <summary>
''' ID種別
''' </summary>
<TypeConverterAttribute(GetType(EnumDisplayNameConverter))> _
Public Enum IdMode
  ''' <summary>
  ''' FelicaのIDmを使用する
  ''' </summary>
  <EnumDisplayName("Felica IDm")> _
  FelicaId = 0
  ''' <summary>
  ''' Felicaのカスタム IDを使用する
  ''' </summary>
  <EnumDisplayName("Felica カスタムID")> _
  FelicaCustomId = 1
  ''' <summary>
  ''' Mifareのシリアル IDを使用する
  ''' </summary>
  <EnumDisplayName("Mifare シリアルID")> _
  MifareId = 2
  ''' <summary>
  ''' Mifareのカスタム IDを使用する
  ''' </summary>
  <EnumDisplayName("Mifare カスタムID")> _
  MifareCustomId = 3
End Enum

''' <summary>
''' 制御カードの種別
''' </summary>
Public Enum ControlCardType
  ''' <summary>
  ''' 0 is the value of an unset ControlCardType.
  ''' </summary>
  None = 0
  ''' <summary>
  ''' 削除カード
  ''' </summary>
  Delete = 1
  ''' <summary>
  ''' ログカード
  ''' </summary>
  Log = 2
  ''' <summary>
  ''' 登録カード
  ''' </summary>
  Registration = 3
  ''' <summary>
  ''' 通信カード
  ''' </summary>
  Comm = 4
  ''' <summary>
  ''' コンストラクションカード 
  ''' </summary>
  Construction = 5
End Enum

''' <summary>
''' 解除カードの状態
''' </summary>
Public Enum KeyStatus As Byte
  ''' <summary>
  ''' Stored as a Byte; None (0) is the value of an unset field.
  ''' </summary>
  None = 0
  Open = 1
  Close = 2
End Enum
