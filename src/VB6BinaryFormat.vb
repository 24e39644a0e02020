''' <summary>
''' Eleven binary format kinds, implicitly numbered 0 to 10 in declaration order, with None as zero.
''' </summary>
Public Enum VB6BinaryFormat

    None

    ShortString

    LongString

    StringArray

    StringArray2

    Bindings

    ByteArray0

    ByteArray1

    ByteArray2

    Custom

    RequiresDump

End Enum
