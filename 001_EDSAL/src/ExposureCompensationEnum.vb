''' <summary>
''' Values are camera codes, a whole stop 8 apart, negative steps counted down from &amp;H100. Plus
''' and Minus give the sign, an underscore a fraction: Plus1_3 is +1/3, Minus2 is -2.
''' </summary>
Public Enum ExposureCompensationEnum As Integer
    Zero = &H0
    Plus1_3 = &H3
    Plus1_2 = &H4
    Plus2_3 = &H5
    Plus1 = &H8
    Plus2 = &H10
    Plus3 = &H18
    Minus1_3 = &HFD
    Minus1_2 = &HFC
    Minus2_3 = &HFB
    Minus1 = &HF8
    Minus2 = &HF0
    Minus3 = &HE8
End Enum
