''' <summary>
''' Values start at 1, so a zero ConvSQL matches no member.
''' </summary>
Public Enum ConvSQL
    CHAR_CV = 1
    BOOL_CV = 2
    DATE_CV = 3
    DOUBLE_CV = 4
    SINGLE_CV = 5
    INTEGER_CV = 6
    LONG_CV = 7
    INT16_CV = 8
    INT32_CV = 9
    INT64_CV = 10
End Enum
