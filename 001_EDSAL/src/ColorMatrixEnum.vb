''' <summary>
''' Matrix1 through Matrix7 take values 1 to 7. UnknownOrCustomized is Int32.MaxValue.
''' </summary>
Public Enum ColorMatrixEnum As Integer
    Matrix1 = 1
    Matrix2 = 2
    Matrix3 = 3
    Matrix4 = 4
    Matrix5 = 5
    Matrix6 = 6
    Matrix7 = 7
    UnknownOrCustomized = Int32.MaxValue
End Enum
