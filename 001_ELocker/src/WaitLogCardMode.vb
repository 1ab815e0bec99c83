''' <summary>
''' There are only two modes; a value outside 0–1 names no mode.
''' </summary>
Public Enum WaitLogCardMode
    GetUserLog = 0      '入退記録読込
    ClearUserLog = 1    '入退記録消去
End Enum
