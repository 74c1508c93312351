''' <summary>
''' Maps f-number names to integer codes that rise with the f-number, from 8 for F1 to 112 for F91.
''' F1, F1_4, F2, F2_8, F4 and the later names of that series sit exactly 8 codes apart. Invalid is
''' -1, below every code.
''' </summary>
Public Enum ApertureValuesEnum As Integer

    F1 = 8
    F1_1 = 11
    F1_2 = 12
    F1_2_3 = 13
    F1_4 = 16
    F1_6 = 19
    F1_8 = 20
    F1_8_3 = 21
    F2 = 24
    F2_2 = 27
    F2_5 = 28
    F2_5_3 = 29
    F2_8 = 32
    F3_2 = 35
    F3_5 = 36
    F3_5_3 = 37
    F4 = 40
    F4_0_3 = 43
    F4_5 = 44
    F5_6_3 = 45
    F5_6 = 48
    F6_3 = 51
    F6_7 = 52
    F7_1 = 53
    F8 = 56
    F9 = 59
    F9_5 = 60
    F10 = 61
    F11 = 64
    F13_0_3 = 67
    F13 = 68
    F14 = 69
    F16 = 72
    F18 = 75
    F19 = 76
    F20 = 77
    F22 = 80
    F25 = 83
    F27 = 84
    F29 = 85
    F32 = 88
    F36 = 91
    F38 = 92
    F40 = 93
    F45 = 96
    F51 = 99
    F54 = 100
    F57 = 101
    F64 = 104
    F72 = 107
    F76 = 108
    F80 = 109
    F91 = 112
    Invalid = -1
End Enum
