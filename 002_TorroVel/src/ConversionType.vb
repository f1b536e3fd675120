''' <summary>
''' Names two conversion directions, numbered from 1, so zero matches no member.
''' </summary>
Public Enum ConversionType
    ConvertToIBAN = 1
    ConvertTo15Digit = 2
End Enum
