''' <summary>
''' Mifare 認証キー種別
''' </summary>
Public Enum MifareAuthMode As Byte
    ''' <summary> Type A </summary>
    KeyA
    ''' <summary> Type B </summary>
    KeyB
End Enum
