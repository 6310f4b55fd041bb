''' <summary>
''' The source the licence reader asks first; the name is passed to it as ORDER=.
''' </summary>
Public Enum ENUM_READ_LICENSE
    LMS
    DONGLE
End Enum

''' <summary>
''' A module of the program; callers convert its number with CType.
''' </summary>
Public Enum ENUM_MODULE_NUMBER
    None
End Enum

''' <summary>
''' A product whose options the licensing library lists; callers convert its number with CType.
''' </summary>
Public Enum Product
    None
End Enum

''' <summary>
''' A kind of licence option; callers convert its number with CType.
''' </summary>
Public Enum OptionType
    None
End Enum
